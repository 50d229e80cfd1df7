' Registers the "FileOpen" options page. Its CreatePage builds a FileOpenPage for the given form
' with True and ignores the document argument.
Imports System.Windows.Forms
Imports Evdavik.BaseData

<Infrastructure.Attributes.OptionsPageAttribute("FileOpen", "Datei-Einstellungen")> _
Public Class FileOpenPageDefinition

	Inherits OptionsPageDefinition
	Public Sub New()
		MyBase.New("FileOpen", "FP.Caption")
	End Sub

	Public Overrides Function CreatePage(ByVal form As IFormOptions, ByVal doc As IDocument) As UserControl
		Return New FileOpenPage(form, True)
    End Function

End Class
