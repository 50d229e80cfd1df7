' Catch-all file types named by the localized "AllFiles" text, with ".*" as extension.
' GenericFileType opens plain files, while MemoryFileType refuses to create streams.
Imports System.IO
Imports Evdavik.BaseData

Public Class GenericFileType
	Inherits PlainFileType

	Public Sub New()
		MyBase.New(Central.Instance.Get(Of ILocalizeString)(Sole.Translator).Item("AllFiles"), ".*", False)
	End Sub

End Class

Public Class MemoryFileType
    Inherits PlainFileType

    Public Sub New()
        MyBase.New(Central.Instance.Get(Of ILocalizeString)(Sole.Translator).Item("AllFiles"), ".*", False)
    End Sub

    Public Overrides Function CreateStream(filename As String, OpenReadOnly As Boolean, mode As FileMode) As IBaseStream
        ' Any attempt to open a stream through this type fails.
        Throw New NotSupportedException
    End Function
End Class
