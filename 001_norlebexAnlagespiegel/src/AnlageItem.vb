' Strategies that decide which assets feed a balance-sheet figure and read one value per asset and
' year. A caller tests each asset with Match and calls GetItem only for the ones that match,
' passing the interval calendar, the asset-year index and the plan years. The depreciation,
' addition and book-value items take their value from the calendar's CalculateUpTo result. The
' disposal item reads the asset's own period record directly.
Imports Evdavik.Algebra

Public MustInherit Class AnlageItem

	Public MustOverride Function Match(a As Anlage) As Boolean

	Public MustOverride Function GetItem(a As Anlage, ai As AnlageIntervalle, anlagejahr As AnlageIndex, planungen As teldarel.data.Jahresabschluss()) As Double

	Protected Sub New()
	End Sub

End Class

Public Class AbschreibungsItem
	Inherits AnlageItem

	''' <summary>
	''' Compared case-insensitively against the asset's depreciation position, not its balance-sheet
	''' position.
	''' </summary>
	Private ReadOnly m_item As String

	Public Sub New(item As String)
		m_item = item
	End Sub

	Public Overrides Function Match(a As Anlage) As Boolean
		Return String.Equals(m_item, a.abschreibungsposition, StringComparison.OrdinalIgnoreCase)
	End Function

	Public Overrides Function GetItem(a As Anlage, ai As AnlageIntervalle, anlagejahr As AnlageIndex, planungen As teldarel.data.Jahresabschluss()) As Double
		Return ai.CalculateUpTo(anlagejahr, a, planungen).Abschreibung
	End Function

End Class

Public Class AbgangsItem
	Inherits AnlageItem

	Private ReadOnly m_item As String
	Private ReadOnly m_position As String

	Public Sub New(item As String)
		m_item = item.ToLower()
		' Drops the last six characters of the lower-cased item, so a 16-character item keeps its
		' first 10 as the position to match; an item shorter than six characters makes Substring
		' throw.
		m_position = m_item.Substring(0, m_item.Length - 6)
	End Sub

	Public Overrides Function Match(a As Anlage) As Boolean
		Return String.Equals(m_position, a.bilanzposition, StringComparison.OrdinalIgnoreCase)
	End Function

	Public Overrides Function GetItem(a As Anlage, ai As AnlageIntervalle, anlagejahr As AnlageIndex, planungen As teldarel.data.Jahresabschluss()) As Double
		' Reads the recorded disposals of the period that starts at this asset year's balance
		' interval start, without running CalculateUpTo.
		Return a(ai.Bilanzintervalle(anlagejahr.index).anfang).abgaenge
	End Function

End Class


Public Class ZugangsItem
	Inherits AnlageItem

	Private ReadOnly m_item As String
	Private ReadOnly m_position As String

	Public Sub New(item As String)
		m_item = item.ToLower()
		m_position = m_item.Substring(0, m_item.Length - 6)
	End Sub

	Public Overrides Function Match(a As Anlage) As Boolean
		Return String.Equals(m_position, a.bilanzposition, StringComparison.OrdinalIgnoreCase)
	End Function

	Public Overrides Function GetItem(a As Anlage, ai As AnlageIntervalle, anlagejahr As AnlageIndex, planungen As teldarel.data.Jahresabschluss()) As Double
		Return ai.CalculateUpTo(anlagejahr, a, planungen).Investition
	End Function

End Class

Public Class BilanzAnlageItem
	Inherits AnlageItem

	Private ReadOnly m_item As String

	Public Sub New(item As String)
		m_item = item
	End Sub

	Public Overrides Function Match(a As Anlage) As Boolean
		Return String.Equals(m_item, a.bilanzposition, StringComparison.OrdinalIgnoreCase)
	End Function

	Public Overrides Function GetItem(a As Anlage, ai As AnlageIntervalle, anlagejahr As AnlageIndex, planungen As teldarel.data.Jahresabschluss()) As Double
		Return ai.CalculateUpTo(anlagejahr, a, planungen).BWEnde
	End Function

End Class
