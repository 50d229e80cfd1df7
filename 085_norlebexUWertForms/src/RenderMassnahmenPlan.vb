' Builds and draws a landscape table of the measure plan. It has a title row, a twelve-column
' header, a row for the inventory's standard set, a row for each named measure and a bold sum row.
' SetData stores the measure inventory and the currency formatter from a UWDocument. RenderTable
' reads both to build a new TableDef, applies the default frame and the column width caps, and
' then draws it. Shares are printed with the "0.#%" format, and amounts go through the document's
' currency formatter.
Imports Evdavik

Imports Evdavik.Render
Imports Evdavik.Elements.Table
Imports norlebex.Massnahmen
Imports System.Drawing

Public Class RenderMassnahmenPlan
    Inherits TableRenderInfo

    ''' <summary>
    ''' Holds the measure inventory stored by SetData. It stays Nothing until then, and RenderTable
    ''' throws while it is Nothing.
    ''' </summary>
    Private m_mi As Massnahmeinventar
    ''' <summary>
    ''' Currency formatter from the same document. It formats the equity change and remaining cost
    ''' columns of the standard row, each measure row and the sum row.
    ''' </summary>
    Private m_currency As Formatting.INumberConvertible(Of Double)
    Public Sub New()
        ' Landscape format makes room for the twelve columns.
        MyBase.Landscape = True
    End Sub
    Public Overrides Sub RenderTable(r As RenderLayoutArgs)
        ' SetData must run before rendering, because the table needs the measure inventory.
        If m_mi Is Nothing Then
            Throw New ArgumentNullException("RenderMassnahmenPlan-mi")
        End If
        ' A fresh TableDef is built on each call, so rendering twice does not append rows to the
        ' previous table.
        table = New TableDef
        ' Right alignment is set for the whole table. Only the name and flag cells below set their
        ' own alignment.
        table.align = ContentAlignment.MiddleRight
        Dim currentrow As TableRow
        Dim cell As TableCell

        currentrow = table.AddRow
        currentrow.CopyProperties(TableStyles.Title)
        cell = currentrow.AddCell("Maßnahmen Plan", False)
        ' The colspan of 12 matches the twelve header columns. Every data row must add its cells
        ' in the same order as the header.
        cell.colspan = 12

        currentrow = table.AddRow
        currentrow.CopyProperties(TableStyles.Header)
        currentrow.AddCell("Maßnahme", False)
        currentrow.AddCell("aktiviert", False)
        currentrow.AddCell("Umsatzänderung", False)
        currentrow.AddCell("Änderung Materialkostenquote", False)
        currentrow.AddCell("Änderung Personalaufwand", False)
        currentrow.AddCell("Änderung sonstiger Aufwand", False)
        currentrow.AddCell("Sachanlagevermögen Änderung", False)
        currentrow.AddCell("Vorratsvermögen Änderung", False)
        currentrow.AddCell("ForderungenLuL Änderung", False)
        currentrow.AddCell("VerbindlichkeitenLuL Änderung", False)
        currentrow.AddCell("Eigenkapital Änderung", False)
        currentrow.AddCell("Rest Einführungskosten", False)
        currentrow.isheader = True

        currentrow = table.AddRow
        ' The standard set is shown first, followed by each measure with a nonempty _bezeichnung.
        With m_mi.Standard
            CType(currentrow.AddCell(.bezeichnung, False), TableCell).align = ContentAlignment.MiddleLeft

            ' The activation column shows "x" for an active entry and stays empty otherwise.
            Dim actv As String
            If .active Then
                actv = "x"
            Else
                actv = String.Empty
            End If
            CType(currentrow.AddCell(actv, False), TableCell).align = ContentAlignment.MiddleCenter
            ' The "0.#%" format multiplies by 100 and keeps at most one decimal, so 0.125 prints
            ' as 12.5% and 0.1 as 10%. The decimal separator follows the current culture.
            currentrow.AddCell(.umsatzquote.ToString("0.#%"), False)
            currentrow.AddCell(.materialkostenquote.ToString("0.#%"), False)
            currentrow.AddCell(.personalkostenquote.ToString("0.#%"), False)
            currentrow.AddCell(.sonstigekostenquote.ToString("0.#%"), False)
            currentrow.AddCell(.sachanlagenquote.ToString("0.#%"), False)
            currentrow.AddCell(.vorratsvermoegenquote.ToString("0.#%"), False)
            currentrow.AddCell(.forderungenlulquote.ToString("0.#%"), False)
            currentrow.AddCell(.verbindlichkeitenlulquote.ToString("0.#%"), False)
            currentrow.AddCell(m_currency.Format(.eigenkapitalaenderung, False), False)
            currentrow.AddCell(m_currency.Format(.Restkosten, False), False)
        End With
        Dim mn As Massnahme
        For Each mn In m_mi.Massnahmen
            ' The Visual Basic string comparison treats Nothing as equal to "", so measures whose
            ' _bezeichnung is Nothing are skipped too. Each kept row repeats the twelve cells of
            ' the standard row in the same order.
            If mn._bezeichnung <> "" Then
                currentrow = table.AddRow
                CType(currentrow.AddCell(mn.bezeichnung, False), TableCell).align = ContentAlignment.MiddleLeft
                Dim actv As String
                If mn.active Then
                    actv = "x"
                Else
                    actv = String.Empty
                End If
                CType(currentrow.AddCell(actv, False), TableCell).align = ContentAlignment.MiddleCenter
                currentrow.AddCell(mn.umsatzquote.ToString("0.#%"), False)
                currentrow.AddCell(mn.materialkostenquote.ToString("0.#%"), False)
                currentrow.AddCell(mn.personalkostenquote.ToString("0.#%"), False)
                currentrow.AddCell(mn.sonstigekostenquote.ToString("0.#%"), False)
                currentrow.AddCell(mn.sachanlagenquote.ToString("0.#%"), False)
                currentrow.AddCell(mn.vorratsvermoegenquote.ToString("0.#%"), False)
                currentrow.AddCell(mn.forderungenlulquote.ToString("0.#%"), False)
                currentrow.AddCell(mn.verbindlichkeitenlulquote.ToString("0.#%"), False)
                currentrow.AddCell(m_currency.Format(mn.eigenkapitalaenderung, False), False)
                currentrow.AddCell(m_currency.Format(mn.Restkosten, False), False)
            End If

        Next

        ' The first two cells are left blank, so the sums line up with the value columns. From
        ' personnel costs onward, each sum is shown minus 1, so 1.05 prints as "5%". Revenue and
        ' material sums print as returned.
        With m_mi.QuotenSumme(0, teldarel.data.Mix.A)

            currentrow = table.AddRow
            CType(currentrow, TableItem).bold = True
            currentrow.AddCell()
            currentrow.AddCell()

            currentrow.AddCell(.umsatzquote.ToString("0.#%"), False)
            currentrow.AddCell(.materialkostenquote.ToString("0.#%"), False)
            ' The difference is converted to Single before formatting. For example, a sum of 0.97
            ' becomes -0.03 and prints as -3%.
            currentrow.AddCell(CSng(.personalkostenquote - 1).ToString("0.#%"), False)
            currentrow.AddCell(CSng(.sonstigekostenquote - 1).ToString("0.#%"), False)
            currentrow.AddCell(CSng(.sachanlagenquote - 1).ToString("0.#%"), False)
            currentrow.AddCell(CSng(.vorratsvermoegenquote - 1).ToString("0.#%"), False)
            currentrow.AddCell(CSng(.forderungenlulquote - 1).ToString("0.#%"), False)
            currentrow.AddCell(CSng(.verbindlichkeitenlulquote - 1).ToString("0.#%"), False)
            currentrow.AddCell(m_currency.Format(.eigenkapitalaenderung, False), False)
            currentrow.AddCell(m_currency.Format(.Restkosten, False), False)

        End With
        ' The frame is applied after all rows exist. Columns 2 to 9 hold percentages and are
        ' capped at 180, and the two currency columns at 150.
        TableStyles.DefaultTableFrame(table)
        table.Columns(2).maxwidth = 180
        table.Columns(3).maxwidth = 180
        table.Columns(4).maxwidth = 180
        table.Columns(5).maxwidth = 180
        table.Columns(6).maxwidth = 180
        table.Columns(7).maxwidth = 180
        table.Columns(8).maxwidth = 180
        table.Columns(9).maxwidth = 180
        table.Columns(10).maxwidth = 150
        table.Columns(11).maxwidth = 150
        ' Drawing happens only after the frame and column widths are set, onto the graphics object
        ' carried in the layout args.
        table.Render(r.g)


    End Sub

    ''' <summary>
    ''' Stores references to the document's measure inventory and currency formatter. Call it before
    ''' RenderTable, and call it again to show another document.
    ''' </summary>
    Public Sub SetData(doc As UWDocument)
        m_mi = doc.Massnahmeinventar
        m_currency = doc.Currency
    End Sub
End Class
