''' <summary>
''' Leasing effects of one plan year on income, expense and cash, kept by LeasingWirkungen in an
''' array indexed by plan year and read through its default property.
''' </summary>
Public Class LeasingWirkung

	Public sonstigeErtraege As Double
	Public sonstigeAufwaende As Double
	Public liquideMittel As Double
	Public sonstigerAufwandLeasing As Double

End Class


Public Class LeasingWirkungen

	Private m_wirkungen As LeasingWirkung()

	''' <summary>
	''' Each slot gets its own object up front, so At never returns Nothing for an index in range.
	''' </summary>
	Sub New(ByVal years As Integer)
		ReDim m_wirkungen(years - 1)
		For i = 0 To years - 1
			m_wirkungen(i) = New LeasingWirkung
		Next
	End Sub

	Default Public ReadOnly Property At(index As PlanIndex) As LeasingWirkung
		Get
			Return m_wirkungen(index.index)
		End Get
	End Property

	Public ReadOnly Property Length() As Integer
		Get
			Return m_wirkungen.Length
		End Get
	End Property

End Class
