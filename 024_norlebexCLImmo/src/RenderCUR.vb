' Renders the checklist rating stored under "NORLEBEX.CLIMMO" as a table of eight columns: a name
' column plus a rating cell spanning the other seven. SetDocument or SetData must store the rating
' in m_cur before RenderTable runs, because every score is computed from it. Rows go category by
' category, each followed by its risks, then a total row and a footer naming the ends of the
' scale.
Imports Evdavik
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Render
Imports Evdavik.Elements.Chart
Imports Evdavik.Elements.Table
Imports Evdavik.BaseData
Imports Evdavik.Aggr

''' <summary>
''' CLImmo Rating tabellarisch ausgeben
''' </summary>
<ReportAttribute("REPCLIMMO", "Checkliste Immobilienrisiken")>
Public Class RenderCUR
	Inherits TableRenderInfo
	Implements IRenderDocument

#Region "Members"
	''' <summary>
	''' Set only through SetData, and read by every Score call in RenderTable.
	''' </summary>
	Protected m_cur As ChecklisteUnterlagenRating
#End Region 'Members

#Region "Methods"

	''' <summary> Render the Table </summary>
	Public Overrides Sub RenderTable(ByVal r As RenderLayoutArgs)

		table = New TableDef
		table.CellPadding = 4
		table.Columns(0).minwidth = 200 ' UNTERKATEGORY COLUMn
		' Question rows use the light-blue ball, while category and total rows share the white
		' one.
		Dim risiko As New Ball(Color.LightBlue, Color.Blue)
		Dim erfolg As New Ball(Color.White, Color.SteelBlue)

		If r.printing Then
			Dim titrow = table.AddRow(New TableRow())
			titrow.CopyProperties(TableStyles.Header)
			' The title spans all eight columns and is added only when printing.
			titrow.AddCell(Central.Instance.Get(Of ILocalizeString)(Sole.Translator)("CUR.Report")).colspan = 8
			titrow.isheader = True
			titrow.keeptogether = True
		End If


		For Each Kategorie As DocumentCategory In katalog.CUR.categories
			Dim kategorierow = table.AddRow
			kategorierow.keeptogether = True
			kategorierow.CopyProperties(TableStyles.Header)
			kategorierow.AddCell(Kategorie.name)
			' Each score is cast to Single and drawn on a 1 to 7 scale. Category rows pass 14,
			' where question and total rows pass 12.
			kategorierow.AddCell(New RatingCell(erfolg, CSng(Kategorie.Score(m_cur)), 1, 7, True, 14)).colspan = 7

			For Each question As Risk In Kategorie.risks
				Dim questionrow = table.AddRow
				questionrow.keeptogether = True
				questionrow.AddCell(question.name)
				questionrow.AddCell(New RatingCell(risiko, CSng(question.Score(m_cur)), 1, 7, True, 12)).colspan = 7
			Next
		Next

		Dim summenrow = table.AddRow
		summenrow.keeptogether = True
		summenrow.CopyProperties(TableStyles.Header)
		summenrow.AddCell("Summe").align = ContentAlignment.MiddleLeft
		summenrow.AddCell(New RatingCell(erfolg, CSng(katalog.CUR.Score(m_cur)), 1, 7, True, 12)).colspan = 7

		' Eight cells, so the two labels sit under the first and last rating columns, marking the
		' low end as risky and the high end as promising.
		Dim footerrow = table.AddRow
		footerrow.keeptogether = True
		footerrow.AddCell()
		footerrow.AddCell("riskant")
		footerrow.AddCell()
		footerrow.AddCell()
		footerrow.AddCell()
		footerrow.AddCell()
		footerrow.AddCell()
		footerrow.AddCell("vielversprechend")

		' Fixes the first rating column, which holds the "riskant" label, at a width of 150.
		table.Columns(1).fixedwidth = 150

		table.BoxFrame = New Pen(TableStyles.OuterFrameColor, 2)
		table.Render(r.g)

	End Sub
#End Region

#Region "IRenderer"
	''' <summary> Variable für den Render info setzen</summary>
	Public Sub SetData(ByVal cur As ChecklisteUnterlagenRating)
		m_cur = cur
	End Sub

	''' <summary> Check IRenderDocument it was needed to follow the IRenderDocument interface </summary>
	Public Sub SetDocument(ByVal doc As IDocument) Implements IRenderDocument.SetDocument
		' The lookup and cast expect the document to hold a ChecklisteUnterlagenRating under this
		' key, the same key the histogram report reads.
		SetData(CType(doc("NORLEBEX.CLIMMO"), ChecklisteUnterlagenRating))
	End Sub

#End Region
End Class
