' Computes an asset's acquisition cost, book value, depreciation and additions one interval at a
' time and exposes the latest results read-only. ComputedAnlageData.Calculate must run once per
' consecutive interval: it advances the year counter, carries the previous end values into the
' start values, applies the asset's depreciation and investment rules, and stores a copy of itself
' on the asset through AddCAD. Action sets the counter back to -1 and zeroes depreciation and
' additions, so the next run starts at year 0. PerPeriod holds the amounts entered for one period.
Imports Evdavik
Imports Evdavik.Aggr
Imports Evdavik.Properties
Imports Evdavik.Algebra
Imports Evdavik.Basics
Imports Evdavik.Central
Imports Evdavik.Sim
Imports Evdavik.Summary
Imports System.Xml.Serialization
Imports Evdavik.Documents
Imports System.Windows.Forms

Public Class ReadonlyAnlageData

	Public Sub New(anlage As Anlage)
		m_anlage = anlage
	End Sub

	Protected m_AHKAnfang As Double
	Protected m_AHKEnde As Double

	Protected m_BWAnfang As Double
	Protected m_BWEnde As Double
	Protected m_Abschreibung As Double
	Protected m_Investition As Double
	''' <summary>
	''' -1 means no interval has been calculated yet; the first Calculate makes it 0.
	''' </summary>
	Protected m_currentyear As Integer = -1
	Protected m_anlage As Anlage

	ReadOnly Property anlage As Anlage
		Get
			Return m_anlage
		End Get
	End Property

	Public ReadOnly Property currentyear As AnlageIndex
		Get
			Return New AnlageIndex() With {.index = m_currentyear}
		End Get
	End Property

	Public ReadOnly Property Investition As Double
		Get
			Return m_Investition
		End Get
	End Property

	Public ReadOnly Property Abschreibung As Double
		Get
			Return m_Abschreibung
		End Get
	End Property

	Public ReadOnly Property BWAnfang As Double
		Get
			Return m_BWAnfang
		End Get
	End Property

	Public ReadOnly Property BWEnde As Double
		Get
			Return m_BWEnde
		End Get
	End Property

	Public ReadOnly Property AHKAnfang As Double
		Get
			Return m_AHKAnfang
		End Get
	End Property

	Public ReadOnly Property AHKEnde As Double
		Get
			Return m_AHKEnde
		End Get
	End Property

	''' <summary>
	''' Interpolates linearly from the calendar-year start: with AHKAnfang 1000, AHKEnde 1200 and
	''' half a year elapsed, the result is 1100.
	''' </summary>
	Public Function AHKat(at As DateTime) As Double
		Dim sectionSinceYearStart = New Interval(New DateTime(at.Year, 1, 1), at, True)
		Return AHKAnfang + sectionSinceYearStart.LengthInYears * (AHKEnde - AHKAnfang)
	End Function

	Public Function BWat(at As DateTime) As Double
		Dim sectionSinceYearStart = New Interval(New DateTime(at.Year, 1, 1), at, True)
		Return BWAnfang + sectionSinceYearStart.LengthInYears * (BWEnde - BWAnfang)
	End Function

End Class


Public Class ComputedAnlageData

	Inherits ReadonlyAnlageData
	Implements IActionProvider, IAction

	Public Sub New(anlage As Anlage)
		MyBase.New(anlage)
	End Sub

	''' <summary>
	''' The object serves as its own staged action, so the simulation resets this same instance.
	''' </summary>
	Public Function CreateStagedAction(cp As Evdavik.Sim.ActionCreateParam) As Evdavik.Sim.IAction Implements Evdavik.Sim.IActionProvider.CreateStagedAction
		Return Me
	End Function

	Public Sub NextYear()
		m_currentyear = m_currentyear + 1
	End Sub

	Private Sub Action(rp As Evdavik.Sim.ActionParameter) Implements Evdavik.Sim.IAction.Action
		m_currentyear = -1
		m_Abschreibung = 0
		m_Investition = 0
	End Sub

	Private m_competence As New Evdavik.Sim.Competence
	Public ReadOnly Property Competence As Evdavik.Sim.ICompetence Implements Evdavik.Sim.IAction.Competence
		Get
			Return m_competence
		End Get
	End Property

	Private Sub Initialize(rp As Evdavik.Sim.ActionParameter) Implements Evdavik.Sim.IAction.Initialize

	End Sub

	Public Sub Calculate(ByVal IntervalBegin As Date, anlagestart As AnlageIndex, umsatzzuwachs As Double)

		Me.NextYear()
		m_AHKAnfang = m_AHKEnde
		m_BWAnfang = m_BWEnde
		Dim pp = m_anlage(IntervalBegin)
		' The asset's starting year, or an empty start, uses the entered opening values and
		' first-year rules; later years use the block below, while earlier or overflow years run
		' neither block and keep the previous depreciation and addition.
		If (anlagestart.IsEmpty Or anlagestart = currentyear) Then
			m_AHKAnfang = m_anlage.AHKAnfang
			m_BWAnfang = m_anlage.BWAnfang

			If m_anlage.Abschreibung <> 0 Then
				If (m_anlage.FirstAbschreibungManuell) Then
					m_Abschreibung = m_anlage.FirstAbschreibung
				Else
					If m_anlage.Abschreibung = Anlage.Abschreibungstyp.AHKAnfang Then
						m_Abschreibung = m_anlage.afaPercent * AHKAnfang
					End If
					If m_anlage.Abschreibung = Anlage.Abschreibungstyp.BWAnfang Then
						m_Abschreibung = m_anlage.afaPercent * BWAnfang
					End If
				End If
			Else
				m_Abschreibung = pp.abschreibung
			End If

			If m_anlage.investitionsregel Then
				If (m_anlage.FirstInvestitionManuell) Then
					m_Investition = pp.investitionIntern + m_anlage.FirstInvestition
				Else
					' With Abschreibung 100, InvestitionAfa 1, InvestitionUmsatz 0.2, revenue
					' growth 500 and no internal investment, Investition is 100 + 100 = 200.
					m_Investition = pp.investitionIntern + Abschreibung * m_anlage.InvestitionAfa + m_anlage.InvestitionUmsatz * umsatzzuwachs
				End If
			Else
				m_Investition = pp.investitionIntern + pp.investition
			End If

		End If


		If (Not anlagestart.IsEmpty And (anlagestart < currentyear) And Not currentyear.IsOverflow) Then

			If m_anlage.Abschreibung = 0 Then
				m_Abschreibung = pp.abschreibung
			End If
			If m_anlage.Abschreibung = Anlage.Abschreibungstyp.AHKAnfang Then
				m_Abschreibung = m_anlage.afaPercent * AHKAnfang
			End If
			If m_anlage.Abschreibung = Anlage.Abschreibungstyp.BWAnfang Then
				m_Abschreibung = m_anlage.afaPercent * BWAnfang
			End If

			If m_anlage.investitionsregel Then
				m_Investition = pp.investitionIntern + Abschreibung * m_anlage.InvestitionAfa + m_anlage.InvestitionUmsatz * umsatzzuwachs
			Else
				m_Investition = pp.investitionIntern + pp.investition
			End If

		End If

		' Results are clamped at zero: AHKAnfang 1000 plus 200 additions gives AHKEnde 1200, and
		' BWAnfang 800 + 200 − 100 depreciation gives BWEnde 900 when there are no write-ups or
		' disposals.
		m_Abschreibung = Math.Max(0, Abschreibung)
		m_AHKEnde = Math.Max(0, AHKAnfang + Investition - pp.abgaenge)
		m_BWEnde = Math.Max(0, BWAnfang + Investition + pp.zuschreibung - Abschreibung - pp.abgaenge)

		' Stores a shallow copy so later calls do not change the values recorded for this
		' interval.
		m_anlage.AddCAD(IntervalBegin, MemberwiseClone())

	End Sub

End Class

Public Class PerPeriod

	Public begin As Date

	Public investition As Double 'Summe
	<XmlIgnore()>
	Public investitionIntern As Double
	Public zuschreibung As Double
	Public abschreibung As Double
	Public abgaenge As Double


	''' <summary>
	''' Every field is a value type, so the shallow copy is independent of the original.
	''' </summary>
	Public Function Clone() As PerPeriod
		Return MemberwiseClone()
	End Function

End Class
