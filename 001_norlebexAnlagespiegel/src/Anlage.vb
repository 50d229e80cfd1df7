Imports System.Xml.Serialization
Imports norlebex.Divers
Imports Evdavik.Aggr

''' <summary>
''' One fixed asset: opening values, depreciation rule, investment rule, per-year plan figures
''' (PerPeriod) and its sale-and-lease-back instruments.
''' </summary>
Public Class Anlage

	Public Enum Abschreibungstyp
		Manuell = 0
		''' <summary>Figures of the plan (imported), same as Manuell.</summary>
		Plan = 0
		AHKAnfang = 1
		BWAnfang = 2
	End Enum

	Public Event Activate()
	Public Event Renamed(k As Anlage)
	Public Event Deleted(k As Anlage)
	Public Event Modified(k As Anlage)

	Public id As String = Guid.NewGuid().ToString()
	Private m_bezeichnung As String
	Public bilanzposition As String
	Public abschreibungsposition As String
	Public Generic As Boolean
	Public anfang As Date
	Public Abschreibung As Abschreibungstyp
	Public afaPercent As Double
	Public AHKAnfang As Double
	Public BWAnfang As Double
	Public investitionsregel As Boolean
	Public InvestitionUmsatz As Double
	Public InvestitionAfa As Double
	Public FirstInvestition As Double
	Public FirstInvestitionManuell As Boolean
	Public FirstAbschreibung As Double
	Public FirstAbschreibungManuell As Boolean
	Public Umsatzabhaengig As Boolean
	Private m_perperiod As New List(Of Global.norlebex.Anlagespiegel.PerPeriod)
	Private m_instrumente As Leasing() = New Leasing() {}
	Private m_cad As New Dictionary(Of Date, ComputedAnlageData)

	Public Property bezeichnung As String
		Get
			Return m_bezeichnung
		End Get
		Set(value As String)
			If m_bezeichnung <> value Then
				m_bezeichnung = value
				RaiseEvent Renamed(Me)
			End If
		End Set
	End Property

	<XmlElement("Leasing")>
	Public Property Instrumente As Leasing()
		Get
			Return m_instrumente
		End Get
		Set(value As Leasing())
			m_instrumente = If(value, New Leasing() {})
		End Set
	End Property

	<XmlElement("PerPeriod")>
	Public Property PerPeriod As Global.norlebex.Anlagespiegel.PerPeriod()
		Get
			Return m_perperiod.ToArray()
		End Get
		Set(value As Global.norlebex.Anlagespiegel.PerPeriod())
			m_perperiod = New List(Of Global.norlebex.Anlagespiegel.PerPeriod)(If(value, New Global.norlebex.Anlagespiegel.PerPeriod() {}))
		End Set
	End Property

	''' <summary>The figures of the year beginning at begin; created empty on first access.</summary>
	Default Public ReadOnly Property Item(begin As Date) As Global.norlebex.Anlagespiegel.PerPeriod
		Get
			For Each pp In m_perperiod
				If pp.begin = begin Then Return pp
			Next
			Dim n As New Global.norlebex.Anlagespiegel.PerPeriod() With {.begin = begin}
			m_perperiod.Add(n)
			Return n
		End Get
	End Property

	''' <summary>Computed year figures by year begin (last calculation wins).</summary>
	Public Sub AddCAD(begin As Date, cad As ComputedAnlageData)
		m_cad(begin) = cad
	End Sub

	Public Function GetCAD(begin As Date) As ComputedAnlageData
		Dim c As ComputedAnlageData = Nothing
		m_cad.TryGetValue(begin, c)
		Return c
	End Function

	Public Sub OnActivate()
		RaiseEvent Activate()
	End Sub

	Public Sub OnModified()
		RaiseEvent Modified(Me)
	End Sub

	Public Sub RequestDelete()
		RaiseEvent Deleted(Me)
	End Sub

	''' <summary>Adds a message per problem; true when there is none.</summary>
	Public Function IsValid(errors As List(Of String)) As Boolean
		Dim n = errors.Count
		If String.IsNullOrEmpty(bilanzposition) Then errors.Add(String.Format("{0}: Bilanzposition fehlt", bezeichnung))
		If afaPercent < 0 Or afaPercent > 1 Then errors.Add(String.Format("{0}: AfA-Satz ungültig", bezeichnung))
		Dim anteil As Double = 0
		For Each l In Instrumente
			anteil += l.LeasingAnteil
		Next
		If anteil > 1 Then errors.Add(String.Format("{0}: Leasinganteil über 100%", bezeichnung))
		Return errors.Count = n
	End Function

	''' <summary>Generic assets open with the book value of their position in the last actual year.</summary>
	Public Sub UpdateGeneric(istjahr As teldarel.data.Jahresabschluss)
		If Not Generic OrElse istjahr Is Nothing OrElse String.IsNullOrEmpty(bilanzposition) Then Return
		BWAnfang = istjahr(bilanzposition)
		AHKAnfang = BWAnfang
		anfang = istjahr.enddate.AddDays(1)
	End Sub

	''' <summary>
	''' Sale and lease back of the share l.LeasingAnteil at l.LeasingBeginn: the share leaves the
	''' balance at its book value (disposal), the sale brings the market value (cash, gain or loss),
	''' the yearly rate is booked as leasing expense while the contract runs. At the end the share is
	''' bought back at the residual value as a new asset.
	''' </summary>
	Public Sub ApplyLeasing(l As Leasing, neueAnlagen As List(Of Anlage), le As LeasingWirkungen, cad As ComputedAnlageData, ai As AnlageIntervalle)
		Dim start = ai.DateToYear(l.LeasingBeginn)
		Dim bw = cad.BWat(l.LeasingBeginn) * l.LeasingAnteil
		Dim erloes = l.verkehrswert * l.LeasingAnteil
		If Not start.IsEmpty And Not start.IsOverflow Then
			Me(ai.Bilanzintervalle(start.index).anfang).abgaenge += bw
			If start.index < le.Length Then
				Dim w = le(New PlanIndex() With {.index = start.index})
				w.liquideMittel += erloes
				If erloes >= bw Then w.sonstigeErtraege += erloes - bw Else w.sonstigeAufwaende += bw - erloes
			End If
		End If
		Dim rate = l.LeasingrateProJahr(AHKAnfang)
		Dim lint = l.LeasingInterval
		For i = 0 To le.Length - 1
			If i < ai.Bilanzintervalle.Length Then
				Dim share = lint.Intersect(ai.Bilanzintervalle(i)).LengthInYears
				If share > 0 Then
					Dim w = le(New PlanIndex() With {.index = i})
					w.sonstigerAufwandLeasing += rate * share
					w.liquideMittel -= rate * share
				End If
			End If
		Next
		If l.restwert > 0 Then
			Dim rueck As New Anlage() With {.bilanzposition = bilanzposition, .abschreibungsposition = abschreibungsposition, .Abschreibung = Abschreibung, .afaPercent = afaPercent, .anfang = lint.ende.AddDays(1), .AHKAnfang = l.restwert, .BWAnfang = l.restwert}
			rueck.bezeichnung = String.Format("{0} ({1})", bezeichnung, l.bezeichnung)
			neueAnlagen.Add(rueck)
		End If
	End Sub

	Public Function Clone() As Anlage
		Dim c = DirectCast(MemberwiseClone(), Anlage)
		c.m_perperiod = m_perperiod.Select(Function(p) p.Clone()).ToList()
		c.m_instrumente = m_instrumente.Select(Function(x) x.Clone()).ToArray()
		c.m_cad = New Dictionary(Of Date, ComputedAnlageData)
		c.ActivateEvent = Nothing : c.RenamedEvent = Nothing : c.DeletedEvent = Nothing : c.ModifiedEvent = Nothing
		Return c
	End Function

End Class

''' <summary>Year of an asset (0 = first year of the intervals); -1 = none.</summary>
Public Structure AnlageIndex
	Public index As Integer
	Public Overflow As Boolean

	Public Shared ReadOnly Property Empty As AnlageIndex
		Get
			Return New AnlageIndex() With {.index = -1}
		End Get
	End Property

	Public ReadOnly Property IsEmpty As Boolean
		Get
			Return index < 0
		End Get
	End Property

	Public ReadOnly Property IsOverflow As Boolean
		Get
			Return Overflow
		End Get
	End Property

	Public Shared Operator =(a As AnlageIndex, b As AnlageIndex) As Boolean
		Return a.index = b.index
	End Operator
	Public Shared Operator <>(a As AnlageIndex, b As AnlageIndex) As Boolean
		Return a.index <> b.index
	End Operator
	Public Shared Operator <(a As AnlageIndex, b As AnlageIndex) As Boolean
		Return a.index < b.index
	End Operator
	Public Shared Operator >(a As AnlageIndex, b As AnlageIndex) As Boolean
		Return a.index > b.index
	End Operator
End Structure

''' <summary>
''' The balance years an asset is computed over: the plan years, extended by whole years before
''' the first one for assets that start earlier (IncludeDate) and after the last one up to a
''' minimum count.
''' </summary>
Public Class AnlageIntervalle

	Private m_intervalle As New List(Of Interval)
	Private m_vorlauf As Integer

	Public Sub New(planungen As teldarel.data.Jahresabschluss(), minYears As Integer)
		If planungen IsNot Nothing Then
			For Each ja In planungen
				m_intervalle.Add(New Interval(ja.startdate, ja.enddate, True))
			Next
		End If
		If m_intervalle.Count = 0 Then m_intervalle.Add(New Interval(New Date(Date.Today.Year, 1, 1), New Date(Date.Today.Year, 12, 31), True))
		While m_intervalle.Count < minYears
			Dim last = m_intervalle(m_intervalle.Count - 1)
			m_intervalle.Add(New Interval(last.ende.AddDays(1), last.ende.AddYears(1), True))
		End While
	End Sub

	Public Function Clone() As AnlageIntervalle
		Dim c = DirectCast(MemberwiseClone(), AnlageIntervalle)
		c.m_intervalle = New List(Of Interval)(m_intervalle)
		Return c
	End Function

	Public ReadOnly Property Bilanzintervalle As Interval()
		Get
			Return m_intervalle.ToArray()
		End Get
	End Property

	''' <summary>Adds whole years in front until d lies inside the intervals.</summary>
	Public Sub IncludeDate(d As Date)
		If d = Date.MinValue Then Return
		While d < m_intervalle(0).anfang
			Dim first = m_intervalle(0)
			m_intervalle.Insert(0, New Interval(first.anfang.AddYears(-1), first.anfang.AddDays(-1), True))
			m_vorlauf += 1
		End While
	End Sub

	Public Function PlanjahrToAnlagejahr(planjahr As Integer) As AnlageIndex
		Dim i = planjahr + m_vorlauf
		Return New AnlageIndex() With {.index = i, .Overflow = i >= m_intervalle.Count}
	End Function

	Public Function PlanjahrToAnlagejahr(planjahr As PlanIndex) As AnlageIndex
		Return PlanjahrToAnlagejahr(planjahr.index)
	End Function

	Public Function DateToYear(d As Date) As AnlageIndex
		If d = Date.MinValue OrElse d < m_intervalle(0).anfang Then Return AnlageIndex.Empty
		For i = 0 To m_intervalle.Count - 1
			If m_intervalle(i).Contains(d) Then Return New AnlageIndex() With {.index = i}
		Next
		Return New AnlageIndex() With {.index = m_intervalle.Count, .Overflow = True}
	End Function

	''' <summary>Computes the next year of cad (one call per year, in order).</summary>
	Public Sub Calculate(cad As ComputedAnlageData, planungen As teldarel.data.Jahresabschluss())
		Dim y = cad.currentyear.index + 1
		Dim begin As Date
		If y < m_intervalle.Count Then
			begin = m_intervalle(y).anfang
		Else
			begin = m_intervalle(m_intervalle.Count - 1).anfang.AddYears(y - m_intervalle.Count + 1)
		End If
		cad.Calculate(begin, DateToYear(cad.anlage.anfang), Umsatzzuwachs(begin, planungen))
	End Sub

	''' <summary>Computes the asset from its first year up to year jahr and returns that year.</summary>
	Public Function CalculateUpTo(jahr As AnlageIndex, a As Anlage, planungen As teldarel.data.Jahresabschluss()) As ComputedAnlageData
		Dim cad As New ComputedAnlageData(a)
		For i = 0 To Math.Max(0, jahr.index)
			Calculate(cad, planungen)
		Next
		Return cad
	End Function

	''' <summary>Growth of "umsatz" against the previous year in the statement covering begin; 0 when unknown.</summary>
	Public Shared Function Umsatzzuwachs(begin As Date, planungen As teldarel.data.Jahresabschluss()) As Double
		If planungen Is Nothing Then Return 0
		For i = 0 To planungen.Length - 1
			Dim ja = planungen(i)
			If ja IsNot Nothing AndAlso ja.startdate <= begin AndAlso begin <= ja.enddate Then
				Dim vj = If(ja.Vorjahr, If(i > 0, planungen(i - 1), Nothing))
				If vj Is Nothing Then Return 0
				Return ja("umsatz") - vj("umsatz")
			End If
		Next
		Return 0
	End Function

End Class
