Imports System.Xml.Serialization
Imports norlebex.Divers
Imports Evdavik.Aggr
Imports norlebex.Risikofaktor

''' <summary>
''' Sale and lease back of a share of an asset: the share is sold at the market value at
''' LeasingBeginn and leased back for LeasingDauer; the yearly rate is the annuity of the sale
''' value less the present value of the residual value.
''' </summary>
Public Class Leasing
	Implements IMixable, IMixMember

	Public Event DeleteRequested(z As Leasing)

	Public bezeichnung As String = "Leasing"
	Public LeasingAnteil As Double = 1
	Public LeasingBeginn As Date = New Date(Date.Today.Year + 1, 1, 1)
	Public LeasingDauer As New DaySpan(5, 0, 0)
	Public Nutzungsdauer As New DaySpan(10, 0, 0)
	Public zinssatz As New ZinsDefinition()
	Public restwert As Double
	Public verkehrswert As Double
	Private m_mixe As teldarel.data.Mix

	Public Property Mixe As teldarel.data.Mix Implements IMixable.Mixe
		Get
			Return m_mixe
		End Get
		Set(value As teldarel.data.Mix)
			m_mixe = value
		End Set
	End Property

	<XmlIgnore()>
	Public ReadOnly Property MixMemberName As String Implements IMixMember.MixMemberName
		Get
			Return bezeichnung
		End Get
	End Property

	Public Function IsInMix(mix As teldarel.data.Mix) As Boolean
		Return (m_mixe And mix) <> 0
	End Function

	<XmlIgnore()>
	Public ReadOnly Property LeasingInterval As Interval
		Get
			Return New Interval(LeasingBeginn, LeasingDauer.Increase(LeasingBeginn), False)
		End Get
	End Property

	''' <summary>Yearly rate for the leased share; the sale value is the market value, or ahk when none is set.</summary>
	Public Function LeasingrateProJahr(ahk As Double) As Double
		Dim wert = If(verkehrswert <> 0, verkehrswert, ahk) * LeasingAnteil
		Dim n = LeasingInterval.LengthInYears
		If n <= 0 Then Return 0
		Dim z = zinssatz.Festzins
		If z = 0 Then Return (wert - restwert) / n
		Return (wert - restwert / Math.Pow(1 + z, n)) * z / (1 - Math.Pow(1 + z, -n))
	End Function

	Public Sub OnDeleteRequested()
		RaiseEvent DeleteRequested(Me)
	End Sub

	Public Function Clone() As Leasing
		Dim c = DirectCast(MemberwiseClone(), Leasing)
		c.zinssatz = zinssatz.Clone()
		c.DeleteRequestedEvent = Nothing
		Return c
	End Function

End Class

''' <summary>A plain leasing contract: a yearly rate booked on a position while the contract runs.</summary>
Public Class NormalLeasing
	Implements IMixable, IMixMember

	Public Event Activate()
	Public Event DeleteRequested(z As NormalLeasing)

	Public bezeichnung As String = "Leasing"
	Public position As String = String.Empty
	Public LeasingBeginn As Date = New Date(Date.Today.Year + 1, 1, 1)
	Public LeasingDauer As New DaySpan(5, 0, 0)
	Public LeasingRateProJahr As Double
	Public zinssatz As New ZinsDefinition()
	Private m_mixe As teldarel.data.Mix

	Public Property Mixe As teldarel.data.Mix Implements IMixable.Mixe
		Get
			Return m_mixe
		End Get
		Set(value As teldarel.data.Mix)
			m_mixe = value
		End Set
	End Property

	<XmlIgnore()>
	Public ReadOnly Property MixMemberName As String Implements IMixMember.MixMemberName
		Get
			Return bezeichnung
		End Get
	End Property

	Public Function IsInMix(mix As teldarel.data.Mix) As Boolean
		Return (m_mixe And mix) <> 0
	End Function

	<XmlIgnore()>
	Public ReadOnly Property LeasingInterval As Interval
		Get
			Return New Interval(LeasingBeginn, LeasingDauer.Increase(LeasingBeginn), False)
		End Get
	End Property

	Public Sub OnActivate()
		RaiseEvent Activate()
	End Sub

	Public Sub RequestDelete()
		RaiseEvent DeleteRequested(Me)
	End Sub

End Class

''' <summary>The plain leasing contracts of a plan (document member "LeasingInventar").</summary>
Public Class LeasingInventar

	<XmlElement("NormalLeasing")>
	Public leasing As New List(Of NormalLeasing)

End Class

Public Module RisikofaktorExtension
	''' <summary>Expected value of a risk factor in a year (its value there).</summary>
	<System.Runtime.CompilerServices.Extension()>
	Public Function Erwartungswert(rf As Evdavik.TimeSeries.IRisikofaktor, year As Integer) As Double
		Return rf(year)
	End Function
End Module
