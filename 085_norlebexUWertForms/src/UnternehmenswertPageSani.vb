' An options page that edits three rate values of an UnternehmenswertParameter. The constructor
' loads them into input boxes, and the form's ApplyClicked event runs OnApply to copy the boxes
' back. A definition class registers the page and builds it from the document's UWParameter.
Imports Evdavik
Imports Evdavik.Services

Public Class UnternehmenswertPageSani
  Implements ICultureChanged

  Protected uw As UnternehmenswertParameter

  Public Sub New(ByVal form As Documents.IFormOptions, ByVal uw As UnternehmenswertParameter)
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()
    ' The handler is attached before uw is stored, so OnApply must tolerate a missing uw.
    AddHandler form.ApplyClicked, AddressOf OnApply

    ' Add any initialization after the InitializeComponent() call
    Evdavik.Basics.ResourceCulture.Handle(Me)

    Me.uw = uw
    ' Without a parameter object, the boxes keep their designer values.
    If Not uw Is Nothing Then
      S0.SetDoubleValue(uw.steuersatz0)
      S0b.SetDoubleValue(uw.steuersatz0b)
      Pensionskostensatz.SetDoubleValue(uw.pensionskostensatz)
    End If

  End Sub

  Public Sub OnApply(ByVal bok As Boolean)
    ' Each box writes its current value into the matching field of the uw handed to the
    ' constructor, if one was given.
    If uw Is Nothing Then Return
    S0.GetDoubleValue(uw.steuersatz0)
    S0b.GetDoubleValue(uw.steuersatz0b)
    Pensionskostensatz.GetDoubleValue(uw.pensionskostensatz)
  End Sub

  Public Sub OnCultureChanged() Implements ICultureChanged.OnCultureChanged
    ' Each caption is looked up by translator key, so a culture switch relabels the page.
    With Central.Instance.Translator
      Text = .Item("VC.Unternehmensbewertung")
      Label6.Text = .Item("VC.S-0b(GewichtungSteuersatzWACC)")
      Label2.Text = .Item("VC.S-0(GewichtungSteuersatzUW/FCF)")
      Unternehmenswert.Text = .Item("VC.Parameter")
      Label20.Text = .Item("VC.Pensionsrückstellungskostensatz")
      Label39.Text = .Item("VC.Fremdkapitalzinskorrektur")
    End With
  End Sub

End Class

<Infrastructure.Attributes.OptionsPage("UnternehmenswertSani", "Unternehmenswert-Sanierung")> _
Public Class UnternehmenswertPageSaniDefinition
  Inherits BasicApp.OptionsPageDefinition

  Public Sub New()
    ' This key matches the attribute's first argument.
    MyBase.New("UnternehmenswertSani", "VC.Unternehmensbewertung")
  End Sub

  Public Overrides Function CreatePage(ByVal form As Documents.IFormOptions, ByVal doc As Documents.IDocument) As System.Windows.Forms.UserControl
    ' The page edits the parameter object of a fresh UWDocument wrapper built around doc.
    Dim uwdoc As New UWDocument(doc)
    Return New UnternehmenswertPageSani(form, uwdoc.UWParameter)
  End Function
End Class
