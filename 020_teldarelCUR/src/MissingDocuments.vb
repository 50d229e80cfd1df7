''' <summary>The catalogue documents of one category that the checklist does not name as present.</summary>
Public Class MissingDocuments
    Public ReadOnly category As String
    Public ReadOnly documents As New List(Of RatingDocument)

    Public Sub New(ByVal category As String)
        Me.category = category
    End Sub
End Class

''' <summary>Registers the document member TELDAREL.CUR (the checklist answers); the catalogue is katalog.CUR (009).</summary>
<Evdavik.Infrastructure.Attributes.Extension("TeldarelCUR", "Checkliste Bankgespräch")>
Public Class CURExtension
    Inherits Evdavik.Documents.Extension

    Public Sub New()
        AddSpecification(New Evdavik.Documents.MemberSpecification(Of ChecklisteUnterlagenRating)("TELDAREL.CUR"))
    End Sub
End Class
