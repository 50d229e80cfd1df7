' Registers the Risikobemessung options page; CreatePage builds a RisikobemessungPage from the
' form and the document wrapped as a UWDocument.
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.BasicApp
Imports Evdavik.Documents

<OptionsPage("Risikobemessung", "Risikobemessung")>
Public Class RisikobemessungPageDefinition
  Inherits OptionsPageDefinition
  Public Sub New()
    MyBase.New("Risikobemessung", "Risikobemessung")
  End Sub

  Public Overrides Function CreatePage(form As IFormOptions, doc As IDocument) As UserControl
    Return New RisikobemessungPage(form, New UWDocument(doc))
  End Function
End Class
