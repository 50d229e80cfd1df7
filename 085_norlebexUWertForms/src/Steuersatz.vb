' Provides an options page for company valuation settings: two tax-rate weights, a target equity
' ratio and a pension cost rate from the document's parameters, plus the shared cash line value on
' UWExtension. The definition class registers the page, and each CreatePage call wraps the given
' document in a new UWDocument. The page fills its fields in the constructor, writes them back
' when the hosting form raises ApplyClicked, and sets its captions from translation keys in
' OnCultureChanged.
Imports Evdavik.Infrastructure
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.BasicApp
Imports Evdavik.Basics

Imports Evdavik.Documents
Imports Evdavik

Public Class UnternehmenswertPage
    Inherits System.Windows.Forms.UserControl
    Implements Evdavik.ICultureChanged

    Protected unt As UWDocument

    Sub New(ByVal form As IFormOptions, ByVal unt As UWDocument)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        AddHandler form.ApplyClicked, AddressOf OnApply
        ResourceCulture.Handle(Me)

        Me.unt = unt
        ' Fields are only filled when a document is present; otherwise they keep their designer
        ' defaults, and the cash box then shows no stored value.
        If Not unt Is Nothing AndAlso Not unt.doc Is Nothing Then
            S0.SetPercentValue(unt.UWParameter.steuersatz0)
            S0b.SetPercentValue(unt.UWParameter.steuersatz0b)

            Me.CashLinie.Text = UWExtension.cash.ToString

            Me.Zieleigenkapitalquote.SetPercentValue(unt.UWParameter.zieleigenkapitalquote)
            Me.Pensionskostensatz.SetPercentValue(unt.UWParameter.pensionskostensatz)
        End If
    End Sub

    Public Sub OnApply(ByVal bok As Boolean)
        Dim cashWert As Double

        ' Parsing uses the current culture with NumberStyles.Number, so in en-US "1,234.5" gives
        ' 1234.5; text that fails to parse leaves the cash value unchanged.
        If Double.TryParse(Me.CashLinie.Text, Globalization.NumberStyles.Number, Nothing, cashWert) Then
            If UWExtension.cash <> cashWert Then
                UWExtension.cash = cashWert
            End If
        End If

        ' The cash value is applied before this check, so it is stored even when no document is
        ' open.
        If unt Is Nothing OrElse unt.doc Is Nothing Then Return

        ' A refused entry (marked on its box) leaves the stored value as it was.
        Dim v As Double
        If S0.GetPercentValue(v) Then unt.UWParameter.steuersatz0 = v
        If S0b.GetPercentValue(v) Then unt.UWParameter.steuersatz0b = v

        If Zieleigenkapitalquote.GetPercentValue(v) Then unt.UWParameter.zieleigenkapitalquote = v
        If Pensionskostensatz.GetPercentValue(v) Then unt.UWParameter.pensionskostensatz = v

    End Sub

    Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
        ' The translator is fetched once and then looked up by key for each caption.
        Dim v As Evdavik.ILocalizeString = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)

        Me.Text = v("VC.Unternehmensbewertung")

        Me.Label8.Text = v("VC.WachstumRenditeVerhältnisCashLinie")
        Me.Label6.Text = v("VC.S-0b(GewichtungSteuersatzWACC)")
        Me.Label2.Text = v("VC.S-0(GewichtungSteuersatzUW/FCF)")
        Me.Unternehmenswert.Text = v("VC.Parameter")

        Me.Label20.Text = v("VC.Pensionsrückstellungskostensatz")

        Me.Label39.Text = v("VC.Fremdkapitalzinskorrektur")
        Me.Label17.Text = v("VC.Zieleigenkapitalquote")
        Me.GroupBox3.Text = v("VC.FVMarakonMatrix")

    End Sub

End Class

<OptionsPage("Unternehmenswert", "Unternehmenswert")> _
Public Class UnternehmenswertPageDefinition
    Inherits OptionsPageDefinition

    Public Sub New()
        MyBase.New("Unternehmenswert", "Unternehmensbewertung")
    End Sub

    Public Overloads Overrides Function CreatePage(ByVal form As IFormOptions, ByVal doc As IDocument) As System.Windows.Forms.UserControl
        Return New UnternehmenswertPage(form, New UWDocument(doc))
    End Function
End Class
