' Builds framed, right-aligned tables. RenderNL shows each leasing of a LeasingInventar with its
' period and yearly rate, and RenderKredite shows each Anlage of an Anlageinventar by name beside
' an empty cell. SetData must be called before RenderTable, which reads the stored inventory.
' Clicking a name cell calls OnActivate on the item held in that cell's link.
Imports norlebex.Render
Imports Evdavik
Imports Evdavik.Render
Imports Evdavik.Output
Imports Evdavik.Elements.Table
Imports Evdavik.Output.Devices

Imports System.Drawing

Public Class RenderNL : Inherits Evdavik.Render.TableRenderInfo

	Dim ki As LeasingInventar

	Public Sub New()
		MyBase.New()
	End Sub

	Public Overrides Sub RenderTable(ByVal r As RenderLayoutArgs)
		' A fresh TableDef on each render keeps rows from earlier renders from piling up.
		Me.table = New TableDef()
		Me.table.align = ContentAlignment.MiddleRight
		For Each kredit As NormalLeasing In ki.leasing
			ErgLine(kredit)
		Next

		table.KeepAllTogether()

		TableStyles.DefaultTableFrame(table)

		table.Render(r.g)
	End Sub

	Protected Sub ErgLine(ByVal kredit As NormalLeasing)
		Dim row As TableRow = table.AddRow()
		Dim c As New TableCell(kredit.bezeichnung, False)
		c.link = kredit
		AddHandler c.Clicked, AddressOf OnKreditClicked
		row.AddCell(c)
		row.AddCell(String.Format("{0}-{1}", kredit.LeasingBeginn.ToShortDateString(), kredit.LeasingInterval.ende.ToShortDateString()), False)
		' "#,##0" rounds to whole units with group separators, e.g. 12345.6 becomes "12,346" under
		' an English culture.
		row.AddCell(String.Format("{0:#,##0}", kredit.LeasingRateProJahr), False)
	End Sub

	Public Sub SetData(ByVal ki As LeasingInventar)
		Me.ki = ki
	End Sub

	Protected Sub OnKreditClicked(ByVal link As Object)
		' The link holds the NormalLeasing that ErgLine set, so the cast matches.
		DirectCast(link, NormalLeasing).OnActivate()
	End Sub

End Class


Public Class RenderKredite : Inherits Evdavik.Render.TableRenderInfo

	Dim ki As Anlageinventar

	Public Sub New()
		MyBase.New()
	End Sub


	Public Overrides Sub RenderTable(ByVal r As RenderLayoutArgs)
		Me.table = New TableDef()
		Me.table.align = ContentAlignment.MiddleRight
		For Each kredit As Anlage In ki.Anlagen
			ErgLine(kredit)
		Next

		table.KeepAllTogether()

		TableStyles.DefaultTableFrame(table)

		table.Render(r.g)
	End Sub

	Protected Sub ErgLine(ByVal kredit As Anlage)
		Dim row As TableRow = table.AddRow()
		Dim c As New TableCell(kredit.bezeichnung, False)
		c.link = kredit
		AddHandler c.Clicked, AddressOf OnKreditClicked
		row.AddCell(c)
		' The empty cell gives every row two cells.
		row.AddCell()
	End Sub

	Public Sub SetData(ByVal ki As Anlageinventar)
		Me.ki = ki
	End Sub

	Protected Sub OnKreditClicked(ByVal link As Object)
		DirectCast(link, Anlage).OnActivate()
	End Sub

End Class


Public Structure PlanIndex

	Public index As Integer

End Structure
