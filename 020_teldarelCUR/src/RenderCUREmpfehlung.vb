' Finds, per catalogue category, the documents whose ids the checklist lacks, and renders them as
' a one-column table. SetDocument unwraps the checklist and passes it to SetData, which fills
' m_missing. RenderTable reads only m_missing, so SetData must run first.
Imports Evdavik
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Documents
Imports Evdavik.Render
Imports Evdavik.Elements.Table

<Report("REPCUR", "Checkliste Bankgespräch")>
Public Class RenderCUREmpfehlung
	Inherits TableRenderInfo
	Implements IRenderDocument

	''' <summary>
	''' Each entry holds at least one document, because SetData adds only non-empty groups.
	''' </summary>
	Protected m_missing As List(Of MissingDocuments) = New List(Of MissingDocuments)

	Public Overrides Sub RenderTable(r As RenderLayoutArgs)
		table = New TableDef()


		table.CellPadding = 4
		table.Columns(0).minwidth = 200
		Dim row As TableRow

		If r.printing Then
			row = table.AddRow(New TableRow())
			row.CopyProperties(TableStyles.Header)
			row.AddCell(Services._CentralServices.Translator(Central.Instance)("CUR.Report"), False)
			row.isheader = True
			row.keeptogether = True
		End If

		' Reached when the checklist has every catalogue id, or before SetData has run.
		If m_missing.Count = 0 Then
			row = table.AddRow()
			row.keeptogether = True
			row.AddCell(Services._CentralServices.Translator(Central.Instance)("CUR.Complete"), False)
		Else
			For Each cat As MissingDocuments In m_missing
				row = table.AddRow()
				row.keeptogether = True

				row.CopyProperties(TableStyles.Header)
				row.AddCell(cat.category, False)

				For Each rd As RatingDocument In cat.documents
					row = table.AddRow()
					row.keeptogether = True
					row.AddCell(rd.name, False)
				Next
				' Here row is the category's last document row, so this ends that category's
				' kept-together chain.
				row.keeptogether = False

			Next

		End If


		table.Columns(0).maxwidth = CInt(r.pagewidth)
		table.BoxFrame = New Pen(TableStyles.OuterFrameColor, 2)
		table.setInnerFrame(New Pen(Color.LightGray, 1))
		table.Render(r.g)
	End Sub

	Public Sub SetData(cur As ChecklisteUnterlagenRating)
		m_missing.Clear()
		For Each cat As DocumentCategory In katalog.CUR.categories
			Dim md As MissingDocuments = New MissingDocuments(cat.title)
			For Each rd As RatingDocument In cat.documents
				Dim found As Boolean = False
				' A document counts as present if any id matches it exactly. For example, ids
				' {"A","C"} against catalogue A, B, C leave only B missing.
				For Each id As String In cur.ids
					If rd.id = id Then
						found = True
						Exit For
					End If
				Next
				If Not found Then
					md.documents.Add(rd)
				End If
			Next
			If md.documents.Count > 0 Then
				m_missing.Add(md)
			End If
		Next
	End Sub


	Public Sub SetDocument(doc As IDocument) Implements IRenderDocument.SetDocument
		SetData(New SafeWrap(Of ChecklisteUnterlagenRating)(doc, "TELDAREL.CUR").Content)
	End Sub
End Class
