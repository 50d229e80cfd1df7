''' <summary>
''' Exposes one shared, read-only SaniData document member, created from "VC.SANI".
''' </summary>
Public Class Sani
    Public Shared ReadOnly Data As Evdavik.Documents.DocMbr(Of SaniData) = "VC.SANI"
End Class
