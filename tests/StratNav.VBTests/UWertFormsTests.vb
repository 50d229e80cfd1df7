Imports System.Windows.Forms
Imports Evdavik
Imports Evdavik.Documents
Imports Evdavik.Services
Imports norlebex.UWert
Imports norlebex.UWert.Forms
Imports teldarel.data

''' <summary>085 norlebex.UWert.Forms: the UWert option pages and parameter boxes edit the valuation parameters of the document.</summary>
Public Class UWertFormsTests
	Private Class TestSettings
		Inherits System.Configuration.ApplicationSettingsBase
	End Class

	''' <summary>A document with one actual and one plan year and the valuation's members (UWExtension).</summary>
	Private Shared Function Dokument() As IDocument
		System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(GetType(NavBase.Program).TypeHandle)
		Dim central = Evdavik.Central.Instance
		If central.Settings() Is Nothing Then
			central.SetInformation(New Intern.StandaloneServiceInformation(Of GlobalRes.ISettingsRegister)(GlobalRes.My.SettingsRegister, Function() New GlobalRes.My()))
			central.Get(Of GlobalRes.ISettingsRegister)(GlobalRes.My.SettingsRegister).SetSettings(central, New TestSettings(), "LocalFileSettingsProvider")
		End If
		Dim daten = "umsatz materialaufwand EBIT eigenkapital eigenkapitalquote nettobankverbindlichkeiten pensionsrueckstellungen".Split(" "c).
			Select(Function(n) New JAConfig.JAData With {.name = n}).ToArray()
		GlobalTemplates.Templates = Evdavik.Aggr.TemplateLoader.Build(New teldarel.MJPlanung.JAConfigN With {.DatenList = {New JAConfig.DataSection With {.name = "Basis", .data = daten}}})
		Dim t As New DocTemplate()
		t.RegisterExtension(New teldarel.uprofil.data.JAExtension())
		t.RegisterExtension(New teldarel.uprofil.data.ACExtension())
		t.RegisterExtension(New norlebex.Unternehmen.AllgExtension())
		t.RegisterExtension(New UWExtension())
		Dim doc As New XMLBasedDocument(t)
		Dim ist = doc.Get(JA.ISTJAHRESABSCHLUESSE) : ist.Clear(True) ' in place of the new document's year
		Dim j0 = ist.CreateJahresabschluss() : j0("umsatz") = 1000 : j0("eigenkapital") = 300 : j0("nettobankverbindlichkeiten") = 200 : j0.enddate = New DateTime(2025, 12, 31) : ist.Add(j0)
		Dim plan = doc.Get(JA.PLANJAHRESABSCHLUESSE) : plan.Clear(True)
		Dim p = plan.CreateJahresabschluss() : p("umsatz") = 1100 : p.enddate = New DateTime(2026, 12, 31) : plan.Add(p)
		Return doc
	End Function

	Private Shared Function Box(Of T As Control)(parent As Control, name As String) As T
		Return DirectCast(parent.Controls.Find(name, True).Single(), T)
	End Function

	<Fact>
	Public Sub OptionPageUnternehmenswertEditsTheParametersOfTheDocument()
		Dim doc = Dokument()
		Dim uwp = doc.Get(VC.UWPARAMETER)
		uwp.zieleigenkapitalquote = 0.25
		Using form As New Evdavik.BasicApp.FormOptions(doc)
			' as the program: the page definition comes from the [OptionsPage] katalog of the module (Application.xml),
			' the options dialog creates the page when its tab is first shown
			Dim loader As New AppComposition.Facility.YModuleLoader()
			loader.Load({New AppComposition.Modules.AssName(New Reflection.AssemblyName("norlebex.UWert.Forms"))}, Path.GetDirectoryName(GetType(UWertFormsTests).Assembly.Location))
			Evdavik.Central.Instance.SetInformation(loader.GetLoaderService())
			Dim entry = Evdavik.Central.Instance.Get(AppComposition.Markup.AppSetup.LoadedModules).GetKatalog("OptionsPage").Values.Single(Function(e) e.Name = "Unternehmenswert")
			form.AddPage(CType(entry.CreateInstance(), IOptionsCreator))
			form.Show()
			Dim quote = Box(Of Evdavik.BaseCtrl.DoubleBox)(form, "Zieleigenkapitalquote")
			Assert.Equal(25, quote.DoubleValue, 6) ' the box shows percent of the fraction
			quote.Text = "40"
			form.OKbutton.PerformClick()
		End Using
		Assert.Equal(0.4, doc.Get(VC.UWPARAMETER).zieleigenkapitalquote, 6)
	End Sub

	<Fact>
	Public Sub FormEKKBetaMethodShowsTheCapmRate()
		Dim doc = Dokument()
		Dim uwp = doc.Get(VC.UWPARAMETER)
		uwp.beta.EquityBeta = 1.5
		Dim ekk As New FormEKK()
		ekk.setdata(uwp, doc)
		' combo order: manuell, autonom, wertorientiert, beta, rating
		Box(Of ComboBox)(ekk, "EKKTyp").SelectedIndex = 3
		Assert.Equal(EKZinsTyp.beta, uwp.eigenkapitalzinstyp)
		' rlz + beta * (market return - rlz) = 0.03 + 1.5 * 0.05
		Assert.Equal(0.105, Box(Of Evdavik.BaseCtrl.DoubleBox)(ekk, "EKK").DoubleValue, 6)
	End Sub

	<Fact>
	Public Sub FormEKKAutonomousMethodFollowsTheAdjustedRatio()
		Dim doc = Dokument()
		doc.Get(JA.PLANJAHRESABSCHLUESSE)(0)("eigenkapitalquote") = 0.5
		Dim uwp = doc.Get(VC.UWPARAMETER)
		uwp.autonom.EKKReference = 0.1 : uwp.autonom.EKQReference = 0.4 : uwp.autonom.ZEQ = 0.3
		Dim ekk As New FormEKK()
		ekk.setdata(uwp, doc)
		Box(Of ComboBox)(ekk, "EKKTyp").SelectedIndex = 1 ' autonom
		Box(Of CheckBox)(ekk, "CheckBox1").Checked = True ' "Zeitverlauf anpassen": the plan year's equity ratio 0.5 in place of ZEQ 0.3
		Assert.Equal(uwp.EKKZ(doc, New EKKParamPerYear(0.5)), Box(Of Evdavik.BaseCtrl.DoubleBox)(ekk, "EKK").DoubleValue, 4)
	End Sub

	<Fact>
	Public Sub BoxSimulationTakesTheDateRangeOfALaterDocument()
		Dim first = Dokument()
		Evdavik.Central.Instance.Set(Of Framework.Simulation.INiveausRequested)(Framework.Simulation.Sole.NiveausRequested, New Evdavik.Sim.NiveauContent())
		Dim sim As New BoxSimulation()
		first.Get(VC.UWPARAMETER).stichtag = New DateTime(2025, 12, 31) : first.Get(VC.UWPARAMETER).Niveau = 0.99 ' a level not offered (0.95): none selected, no rating scale read
		sim.SetData(first.Get(VC.UWPARAMETER), first.Get(JA.PLANJAHRESABSCHLUESSE)(0))
		' the next document is three years later: its range (2028-2029) begins after the first one's (2025-2026) ends
		Dim later = Dokument()
		later.Get(JA.ISTJAHRESABSCHLUESSE)(0).enddate = New DateTime(2028, 12, 31) : later.Get(JA.PLANJAHRESABSCHLUESSE)(0).enddate = New DateTime(2029, 12, 31)
		later.Get(VC.UWPARAMETER).stichtag = New DateTime(2028, 12, 31) : later.Get(VC.UWPARAMETER).Niveau = 0.99
		sim.SetData(later.Get(VC.UWPARAMETER), later.Get(JA.PLANJAHRESABSCHLUESSE)(0))
		Dim picker = Box(Of DateTimePicker)(sim, "DateTimePicker1")
		Assert.Equal({New DateTime(2028, 1, 1), New DateTime(2029, 12, 31), New DateTime(2028, 12, 31)}, {picker.MinDate, picker.MaxDate, picker.Value})
	End Sub
End Class
