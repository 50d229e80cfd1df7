Imports Evdavik.Documents
Imports Evdavik.Sim
Imports Evdavik.Properties
Imports teldarel.data

''' <summary>Typed access to the asset members of a document (like KreditDoc for loans).</summary>
Public Class AnlageDoc

	Public Shared ReadOnly Anlagespiegel As New DocMbr(Of Anlageinventar)("RatNav.Anlagespiegel")
	Public Shared ReadOnly Leasinginventar As New DocMbr(Of LeasingInventar)("RatNav.LeasingInventar")

	Protected ReadOnly m_doc As IReadonlyDoc

	Public Sub New(doc As IReadonlyDoc)
		m_doc = doc
	End Sub

	Public ReadOnly Property anlageinventar As Anlageinventar
		Get
			Return Anlagespiegel.Wrap(m_doc).Content
		End Get
	End Property


	Public ReadOnly Property Planungen As Jahresabschluesse
		Get
			Return JA.PLANJAHRESABSCHLUESSE.Wrap(m_doc).Content
		End Get
	End Property

	''' <summary>The plan years, extended to at least years intervals.</summary>
	Public Function Intervalle(years As Integer) As AnlageIntervalle
		Return New AnlageIntervalle(Planungen.ItemArray, years)
	End Function

	''' <summary>The leasing contracts of li that belong to the mix of alternative.</summary>
	Public Function CreateLeasing(li As LeasingInventar, alternative As Integer) As EffectLeasing
		Dim mix As Mix = MMix.FromIndex(alternative)
		Dim l As New List(Of NormalLeasing)
		If li IsNot Nothing Then
			For Each nl In li.leasing
				If nl.IsInMix(mix) Then l.Add(nl)
			Next
		End If
		Return New EffectLeasing(Intervalle(0), l.ToArray())
	End Function

End Class

''' <summary>
''' Simulation effect of the fixed assets: per plan year the balance and depreciation positions of
''' the assets independent of sales (precomputed) plus those of the sales dependent assets, whose
''' investment follows the simulated sales growth.
''' </summary>
Public Class EffectAnlagespiegel
	Inherits Effect

	''' <summary>Precomputed figures of one plan year.</summary>
	Public Class UmsatzunabhaengigeAnlage
		Public liquideMittel As Double
		Public sonstigeAufwaende As Double
		Public sonstigeErtraege As Double
		Public sonstigeraufwandLeasing As Double
		Public abschreibungenIM As Double
		Public abschreibungenUV As Double
		Public geleisteteAnzahlungenSA As Double
		Public immobileSA As Double
		Public konzessionen As Double
		Public technischeAnlagen As Double
	End Class

	Public Class UmsatzabhaengigeAnlage
		Public ReadOnly anlage As Anlage
		Public Sub New(a As Anlage)
			anlage = a
		End Sub
	End Class

	Protected ReadOnly m_intervalle As AnlageIntervalle
	Protected ReadOnly m_abhaengig As Anlage()
	Protected ReadOnly m_unabhaengig As UmsatzunabhaengigeAnlage()

	Public Sub New(intervalle As AnlageIntervalle, abhaengig As Anlage(), unabhaengig As UmsatzunabhaengigeAnlage())
		m_intervalle = intervalle
		m_abhaengig = If(abhaengig, New Anlage() {})
		m_unabhaengig = If(unabhaengig, New UmsatzunabhaengigeAnlage() {})
	End Sub

	Public Overrides Function CreateStagedAction(param As ActionCreateParam) As IAction
		If param.stage <> StageID.regular Then Return Nothing
		Return New AnlageAction(Me, param.CreateCompetence(), param.period)
	End Function

	''' <summary>Writes the figures of one plan year into the simulated period.</summary>
	Public Sub Apply(year As Integer, p As PropertyProvider, umsatzzuwachs As Double, cads As ComputedAnlageData())
		If year >= 0 AndAlso year < m_unabhaengig.Length Then
			Dim u = m_unabhaengig(year)
			p("liquideMittel") += u.liquideMittel
			p("sonstigeAufwaende") += u.sonstigeAufwaende
			p("sonstigeErtraege") += u.sonstigeErtraege
			' the plain leasing contracts' expense (EffectLeasing, added before this in 026 RFFrame) stays beside the assets'
			p("sonstigerAufwandLeasing") += u.sonstigeraufwandLeasing
			p("abschreibungenIM") = u.abschreibungenIM
			p("abschreibungenUV") = u.abschreibungenUV
			p("geleisteteAnzahlungenSA") = u.geleisteteAnzahlungenSA
			p("immobileSA") = u.immobileSA
			p("konzessionen") = u.konzessionen
			p("technischeAnlagen") = u.technischeAnlagen
		End If
		For i = 0 To m_abhaengig.Length - 1
			Dim a = m_abhaengig(i)
			Dim cad = cads(i)
			Dim begin = If(year < m_intervalle.Bilanzintervalle.Length, m_intervalle.Bilanzintervalle(Math.Max(0, year)).anfang, Date.MinValue)
			cad.Calculate(begin, m_intervalle.DateToYear(a.anfang), umsatzzuwachs)
			p(a.bilanzposition) += cad.BWEnde
			If Not String.IsNullOrEmpty(a.abschreibungsposition) Then p(a.abschreibungsposition) += cad.Abschreibung
		Next
	End Sub

	Private Class AnlageAction
		Implements IAction

		Private ReadOnly m_effect As EffectAnlagespiegel
		Private ReadOnly m_competence As Competence
		Private m_cads As ComputedAnlageData()

		Private ReadOnly m_period As Integer

		Public Sub New(e As EffectAnlagespiegel, c As Competence, period As Integer)
			m_effect = e
			m_competence = c
			m_period = period
		End Sub

		Public ReadOnly Property Competence As ICompetence Implements IAction.Competence
			Get
				Return m_competence
			End Get
		End Property

		Public Sub Action(param As ActionParameter) Implements IAction.Action
			Dim year = m_period
			If m_cads Is Nothing OrElse year = 0 Then m_cads = m_effect.m_abhaengig.Select(Function(a) New ComputedAnlageData(a)).ToArray()
			Dim p = param.simperiod
			Dim vorjahr = TryCast(p, teldarel.data.Jahresabschluss)
			Dim zuwachs As Double = 0
			If vorjahr IsNot Nothing AndAlso vorjahr.Vorjahr IsNot Nothing Then zuwachs = p("umsatz") - vorjahr.Vorjahr("umsatz")
			m_effect.Apply(year, p, zuwachs, m_cads)
		End Sub

		Public Sub Initialize(param As ActionParameter) Implements IAction.Initialize
			m_cads = Nothing
		End Sub
	End Class

End Class

''' <summary>Plain leasing contracts: the yearly rate, pro rata of the contract time in the plan year, is booked as leasing expense.</summary>
Public Class EffectLeasing
	Inherits Effect

	Protected ReadOnly m_raten As Double()

	Public Sub New(intervalle As AnlageIntervalle, leasing As NormalLeasing())
		Dim iv = intervalle.Bilanzintervalle
		ReDim m_raten(iv.Length - 1)
		For Each l In leasing
			For i = 0 To iv.Length - 1
				m_raten(i) += l.LeasingRateProJahr * l.LeasingInterval.Intersect(iv(i)).LengthInYears
			Next
		Next
	End Sub

	''' <summary>Leasing expense per plan year.</summary>
	Public ReadOnly Property Raten As Double()
		Get
			Return m_raten
		End Get
	End Property

	Public ReadOnly Property IsEmpty As Boolean
		Get
			Return m_raten.All(Function(r) r = 0)
		End Get
	End Property

	Public Overrides Function CreateStagedAction(param As ActionCreateParam) As IAction
		If param.stage <> StageID.regular Then Return Nothing
		Return New LeasingAction(Me, param.CreateCompetence(), param.period)
	End Function

	Private Class LeasingAction
		Implements IAction

		Private ReadOnly m_effect As EffectLeasing
		Private ReadOnly m_competence As Competence

		Private ReadOnly m_period As Integer

		Public Sub New(e As EffectLeasing, c As Competence, period As Integer)
			m_effect = e
			m_competence = c
			m_period = period
		End Sub

		Public ReadOnly Property Competence As ICompetence Implements IAction.Competence
			Get
				Return m_competence
			End Get
		End Property

		Public Sub Action(param As ActionParameter) Implements IAction.Action
			Dim year = m_period
			If year >= 0 AndAlso year < m_effect.m_raten.Length Then param.simperiod("sonstigerAufwandLeasing") += m_effect.m_raten(year)
		End Sub

		Public Sub Initialize(param As ActionParameter) Implements IAction.Initialize
		End Sub
	End Class

End Class

''' <summary>Shared settings of the asset part.</summary>
Public Class ASSetup

	''' <summary>The balance positions a generic asset can stand for.</summary>
	Public Shared ReadOnly GenericPositions As String() = {"konzessionen", "immobileSA", "technischeAnlagen", "mobileSA", "geleisteteAnzahlungenSA"}

	Private Shared s_document As IDocument

	Public Shared ReadOnly Property Document As IDocument
		Get
			Return s_document
		End Get
	End Property

	Public Shared Sub SetDocument(doc As IDocument)
		s_document = doc
	End Sub

	''' <summary>Plan templates the part adds (the leasing expense position of the plan years).</summary>
	Public Shared Function PlanungsPositionen() As List(Of ITemplateModifier)
		Return New List(Of ITemplateModifier) From {New TemplateOverwrite(Function() New PropertyDataTemplate(Of Double)("sonstigerAufwandLeasing"))}
	End Function

End Class
