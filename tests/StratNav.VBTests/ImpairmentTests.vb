' These tests drive the impairment form through its named child controls. TypedForm fills the form
' as a host would: a currency, the year, a fresh data object, balance-sheet equity and a pre-tax
' value. It then types bwa, immVM, np, vk and ba. Each test reads the computed boxes' text,
' formatted with the form's currency, or the data object the form writes into. The last test
' instead builds a full document with its extensions and shared settings, and round-trips an input
' through ImpairmentNode.
Imports System.Windows.Forms
Imports Impairment

Public Class ImpairmentTests
    Private Class TestSettings
        Inherits System.Configuration.ApplicationSettingsBase
    End Class

    ''' <summary>
    ''' Find with True searches nested containers too. Indexing with (0) throws when no control has
    ''' that name, so a renamed control fails the test with an exception rather than an assertion.
    ''' </summary>
    Private Shared Function Box(ByVal f As FormImpairment, ByVal name As String) As Control
        Return f.Controls.Find(name, True)(0)
    End Function

    ''' <summary>The form as a host fills it: model, currency, equity, enterprise value; then the inputs are typed.</summary>
    Private Shared Function TypedForm() As FormImpairment
        Dim f As New FormImpairment() With {.currency = New teldarel.common.currency(), .Jahr = "2024"}
        ' Data is set before any box is typed, because AWrongValueIsRejected reads the typed ba
        ' value back from this object.
        f.Data = New Impairment.Impairment()
        f.BilEigenkapital = 1000
        f.UWertVSTR = 1200
        ' Setting Text alone drives the calculation; the tests read results without calling
        ' anything else.
        Box(f, "bwa").Text = "2000"
        Box(f, "immVM").Text = "300"
        Box(f, "np").Text = "800"
        Box(f, "vk").Text = "10"
        Box(f, "ba").Text = "20"
        Return f
    End Function

    <Fact>
    Public Sub ImpairmentTestFromTypedValues()
        Dim f = TypedForm()
        Dim c = f.currency
        ' oek. EK 1100 = Fair Value (> 800); Nutzungswert 1200 * 0.8 = 960; erzielbarer Betrag 1100;
        ' impairment 2000 - 1100 = 900, 700 on the goodwill (2000 - 300 - 1000), 200 not covered
        Assert.Equal(c.Format(1100.0), Box(f, "eB").Text)
        Assert.Equal(c.Format(900.0), Box(f, "Impairment").Text)
        Assert.Equal(c.Format(700.0), Box(f, "ImpairmentGoodwill").Text)
        Assert.Equal(c.Format(200.0), Box(f, "DGNGImpairment").Text)
        ' The 700 goodwill is written off completely, leaving nothing.
        Assert.Equal(c.Format(0.0), Box(f, "RestGW").Text)
        ' Of the 200 the goodwill cannot cover, the immVM value 300 absorbs it, leaving 100.
        Assert.Equal(c.Format(100.0), Box(f, "RestImmVM").Text)
        Assert.Contains(c.Format(900.0), Box(f, "Result").Text)
    End Sub

    <Fact>
    Public Sub NoImpairmentWhenTheRecoverableAmountCoversTheBookValue()
        Dim f = TypedForm()
        f.UWertNSTr = 3000
        ' Checking NachSteuer switches the calculation to the post-tax value set just before and
        ' records the choice in Data.nachsteuer.
        DirectCast(Box(f, "NachSteuer"), RadioButton).Checked = True
        ' Nutzungswert 3000 * 0.8 = 2400 > 2000
        Assert.Equal(f.currency.Format(0.0), Box(f, "Impairment").Text)
        ' Without an impairment the goodwill stays at 2000 - 300 - 1000 = 700.
        Assert.Equal(f.currency.Format(700.0), Box(f, "RestGW").Text)
        Assert.True(f.Data.nachsteuer)
    End Sub

    <Fact>
    Public Sub WithoutACurrencyTheFiguresAreShownWithoutAUnit()
        Dim f As New FormImpairment() With {.Jahr = "2024"}
        f.Data = New Impairment.Impairment()
        f.BilEigenkapital = 1000
        f.UWertVSTR = 1200
        Box(f, "bwa").Text = "2000"
        ' bwa1 echoes the typed bwa value, formatted with the unitless currency when none was
        ' given.
        Assert.Equal(teldarel.common.currency.unitless.Format(2000.0), Box(f, "bwa1").Text)
    End Sub

    <Fact>
    Public Sub AWrongValueIsRejected()
        Dim f = TypedForm()
        Dim ba = DirectCast(Box(f, "ba"), Evdavik.BaseCtrl.PercentBox)
        ba.Text = "150"
        ' ValidateChildren runs the boxes' validation, so the PercentBox range check reports
        ' through its ErrorProvider.
        f.ValidateChildren()
        ' the Abschlag box takes 0..100 %; the form's error provider marks the box
        Assert.NotEqual("", ba.ErrorProvider.GetError(ba))
        ba.Text = "30"
        f.ValidateChildren()
        Assert.Equal("", ba.ErrorProvider.GetError(ba))
        ' The 30 percent typed is stored as the fraction 0.3.
        Assert.Equal(0.3, f.Data.abschlag, 6)
    End Sub

    <Fact>
    Public Sub NodeShowsTheTestForTheLastStatementAndKeepsTheInputs()
        ' the program's settings, which the valuation's members register with
        System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(NavBase.Program).TypeHandle)
        Dim central = Evdavik.Central.Instance
        ' Central.Instance is shared across tests, so the settings register is installed only when
        ' no settings exist yet.
        If Evdavik.Services._CentralServices.Settings(central) Is Nothing Then
            central.SetInformation(New Evdavik.Intern.StandaloneServiceInformation(Of Evdavik.GlobalRes.ISettingsRegister)(Evdavik.GlobalRes.My.SettingsRegister, Function() New Evdavik.GlobalRes.My()))
            central.Get(Of Evdavik.GlobalRes.ISettingsRegister)(Evdavik.GlobalRes.My.SettingsRegister).SetSettings(central, New TestSettings(), "LocalFileSettingsProvider")
        End If
        Dim positionen = "eigenkapital eigenkapitalquote nettobankverbindlichkeiten pensionsrueckstellungen".Split(" "c).Select(Function(n) New teldarel.data.JAConfig.JAData With {.name = n}).ToArray() ' the valuation reads the debts and the equity ratio
        teldarel.data.GlobalTemplates.Templates = Evdavik.Aggr.TemplateLoader.Build(New teldarel.MJPlanung.JAConfigN With {
            .DatenList = {New teldarel.data.JAConfig.DataSection With {.name = "Basis", .data = positionen}}})
        Dim t As New Evdavik.Documents.DocTemplate()
        t.RegisterExtension(New teldarel.uprofil.data.JAExtension())
        t.RegisterExtension(New norlebex.Unternehmen.AllgExtension())
        t.RegisterExtension(New ImpairmentExtension())
        t.RegisterExtension(New teldarel.uprofil.data.ACExtension()) ' the valuation the page takes the company value from, with the findings it reads
        t.RegisterExtension(New norlebex.Risiken.RisikoExtension())
        t.RegisterExtension(New norlebex.UWert.UWExtension())
        Dim doc As New Evdavik.Documents.XMLBasedDocument(t)
        Dim ist = CType(doc(teldarel.data.JA.ISTJAHRESABSCHLUESSE.Name), teldarel.data.Jahresabschluesse)
        ist.Clear(True) ' in place of the new document's year
        Dim ja = ist.CreateJahresabschluss()
        ja.enddate = New Date(2024, 12, 31)
        ja("eigenkapital") = 1000
        ist.Add(ja)
        ' The member is set on the document before ToForm, so the form starts from it.
        CType(doc(ImpairmentExtension.Member), Impairment.Impairment).bilanzwertansatz = 1500
        Dim node As New ImpairmentNode With {.Document = doc}
        ' ToForm fills the form from the document, and control() returns that form.
        node.ToForm()
        Dim f = CType(node.control(), FormImpairment)
        ' no valuation run yet: the company value is not known
        Assert.Equal(f.currency.Format(Double.NaN), Box(f, "uw").Text)
        ' The result text begins with the year of the only statement, which ends in 2024.
        Assert.StartsWith("2024", Box(f, "Result").Text)
        Box(f, "np").Text = "1200"
        ' FromForm writes the typed np box back into the document's Impairment member.
        node.FromForm()
        Assert.Equal(1200.0, CType(doc(ImpairmentExtension.Member), Impairment.Impairment).nettopreis)
    End Sub
End Class
