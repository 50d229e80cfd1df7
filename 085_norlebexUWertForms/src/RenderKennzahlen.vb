' Lays out key-figure tables that compare several company-value models side by side, with a spacer
' column, a title column and one value column per model. SetData must run first: it stores the
' document and models, fills the per-column year list and widens span to match. RenderTable then
' builds a fresh table and result style, lets the subclass fill rows through CreateContent with
' the AddRow helpers, and draws the table. The helpers share the table, span, j, uw and doc
' fields, format numbers in the document currency, and show negative values in red.
Imports Evdavik.Aggr
Imports Evdavik.BaseCtrl
Imports Evdavik.Elements.Table
Imports Evdavik.Formatting
Imports Evdavik.Render
Imports System.Drawing

''' <summary>
''' Basisklasse: Aufteilung in Zeilen und Spalten je Bestandteile uw
''' </summary>
Public MustInherit Class RenderKennzahlen
    Inherits TableRenderInfo

#Region "Declarations"

    ''' <summary>
    ''' One model per value column; AddTitleRow and AddRowUwStr iterate this array directly.
    ''' </summary>
    Protected uw() As Unternehmenswertmodell
    Protected doc As UWDocument
    ''' <summary>
    ''' One year entry per model, filled by SetData; the string and Double AddRow overloads and
    ''' AddRowJahr emit one value cell per entry here.
    ''' </summary>
    Protected j() As teldarel.data.Jahresabschluss
    ''' <summary>
    ''' Shared style for result lines. RenderTable sets it up, and AddRowUW copies it onto rows
    ''' whose UWLine style is "result".
    ''' </summary>
    Protected result As TableCell
    ''' <summary>
    ''' Column count used for colspans: spacer plus title plus one per model, so 3 models give 5.
    ''' </summary>
    Protected span As Integer

#End Region

    ''' <summary>
    ''' Every table starts on a new page; span stays at 2 (spacer and title only) until SetData adds
    ''' the model columns.
    ''' </summary>
    Public Sub New()
        ForcePageBreakBefore = True
        span = 2
    End Sub

    ''' <summary>
    ''' Rebuilds the table on every call, so rows never pile up across renders. The table and the
    ''' result style must exist before CreateContent, because AddRowUW(line) writes into the table
    ''' field and applies result.
    ''' </summary>
    Public Overrides Sub RenderTable(r As RenderLayoutArgs)
        table = New TableDef
        table.align = ContentAlignment.TopRight
        result = New TableCell
        result.TopFrame = New Pen(Color.Black, 1.5F)
        result.bold = True
        ' Werte Zeilen und Spalten, Styles: result
        CreateContent(r.printing)
        table.BoxFrame = New Pen(BaseColors.DarkBackground)
        ' Arrangement
        table.Columns(0).maxwidth = 280
        table.CellPadding = 1
        ' Ausgabe
        table.Render(r.g)
    End Sub

    ''' <summary>
    ''' Stores the inputs and sizes j and span from the model count; with Nothing data, uw and doc
    ''' are still assigned but j and span keep their previous values.
    ''' </summary>
    Public Sub SetData(doc As UWDocument, data() As Unternehmenswertmodell)
        uw = data
        Me.doc = doc
        If data Is Nothing Then Exit Sub
        'unterschiedliche Jahre ermöglichen
        Dim jj(uw.Length - 1) As teldarel.data.Jahresabschluss
        For i As Integer = 0 To uw.Length - 1
            jj(i) = doc.Jahresabschluesse(0)
        Next
        j = jj
        span = 2 + j.Length
    End Sub

#Region "private"
    ''' <summary>
    ''' Reads the Single named by member from each year in j. An empty member gives one blank cell
    ''' spanning span - 1, NaN prints the NaN symbol, and negative values turn red.
    ''' </summary>
    Protected Sub AddRow(table As TableDef, number As numberstyle, title As String, member As String, Optional style As TableItem = Nothing)
        ' Starten
        Dim row As TableRow = table.AddRow()
        row.keeptogether = True
        row.AddCell() ' managt den Abstand des Titels zum Rand durch Erzeugung einer leeren Zelle
        If style IsNot Nothing Then row.CopyProperties(style)
        row.AddCell(title, False).align = ContentAlignment.MiddleLeft
        If member = "" Then
            row.AddCell().colspan = span - 1
        Else
            ' Values
            For Each jahr In j
                Dim v As Single = jahr(member)
                If Single.IsNaN(v) Then
                    row.AddCell(teldarel.common.numberformat.NaNSymbol, False)
                Else
                    Dim cell = row.AddCell(teldarel.common.numberformat.format(v, number, doc.Currency, -1, False), False)
                    If v < 0 Then cell.textcolor = Color.Red
                End If
            Next
        End If
        ' ende
    End Sub


    ''' <summary>
    ''' Replaces {0} in title with the culture label of member, then looks member up through the
    ''' passed year's property template. The loop over j only sets how many cells appear, so each
    ''' cell shows the same value taken from jahr. A missing template or a NaN value prints the NaN
    ''' symbol, and the Double is narrowed to Single before formatting.
    ''' </summary>
    Protected Sub AddRowJahr(table As TableDef, jahr As teldarel.data.Jahresabschluss, number As numberstyle, title As String, member As String, Optional style As TableItem = Nothing)
        ' Starten
        Dim row As TableRow = table.AddRow()
        row.AddCell() ' managt den Abstand des Titels zum Rand durch Erzeugung einer leeren Zelle
        row.keeptogether = True

        If style IsNot Nothing Then row.CopyProperties(style)
        row.AddCell(String.Format(title, CulturePositionLabel.GetLabel(member)), False).align = ContentAlignment.MiddleLeft
        If member = "" Then
            row.AddCell().colspan = span - 1
        Else
            ' Values
            For Each planjahr In j ' zB Liste wertänderungsrate
                Dim p As Evdavik.Properties.PropertyValueTemplate = jahr.Template.GetTemplate(member)
                If p Is Nothing OrElse Double.IsNaN(p.GetAccessor(Of Double)()(jahr)) Then
                    row.AddCell(teldarel.common.numberformat.NaNSymbol, False)
                Else
                    Dim v As Single = p.GetAccessor(Of Double)()(jahr)
                    Dim cell = row.AddCell(teldarel.common.numberformat.format(v, number, doc.Currency, -1, False), False)
                    If v < 0 Then cell.textcolor = Color.Red
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Repeats one fixed value across every model column; a NaN member collapses into a single NaN
    ''' cell spanning span - 1.
    ''' </summary>
    Protected Sub AddRow(table As TableDef, number As numberstyle, title As String, member As Double, Optional style As TableItem = Nothing)
        ' Starten
        Dim row As TableRow = table.AddRow()
        row.AddCell() ' managt den Abstand des Titels zum Rand durch Erzeugung einer leeren Zelle
        row.keeptogether = True

        If style IsNot Nothing Then row.CopyProperties(style)
        row.AddCell(title, False).align = ContentAlignment.MiddleLeft
        If Double.IsNaN(member) Then
            row.AddCell(teldarel.common.numberformat.NaNSymbol, False).colspan = span - 1
        Else
            ' identische Values
            Dim cell As TableCell
            For Each planjahr In j
                If Double.IsNaN(member) Then
                    row.AddCell(teldarel.common.numberformat.NaNSymbol, False)
                Else
                    cell = row.AddCell(teldarel.common.numberformat.format(member, number, doc.Currency, -1, False), False)
                    If member < 0 Then cell.textcolor = Color.Red
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses the table field, so it only works while CreateContent runs; wrapping the single value
    ''' in an array yields exactly one value cell.
    ''' </summary>
    Protected Sub AddRowUW(line As UWLine)
        Dim style As TableItem = Nothing
        If line.style = "result" Then style = result
        Dim value(0) As Double
        value(0) = line.value
        AddRowUW(table, line.numberstyle, line.Label, value, style, line.NanSymbol)
    End Sub
    ''' <summary>
    ''' Like the overload above, but gives one cell per element of values.
    ''' </summary>
    Protected Sub AddRowUW(line As UWLine, values() As Double)
        Dim style As TableItem = Nothing
        If line.style = "result" Then style = result
        AddRowUW(table, line.numberstyle, line.Label, values, style, line.NanSymbol)
    End Sub

    ''' <summary>
    ''' Writes one cell per element of Values rather than one per model, so the caller decides the
    ''' column count. Nothing or an empty array gives one blank spanning cell, and NaN prints
    ''' nansymbol, which defaults to "n.def.".
    ''' </summary>
    Protected Sub AddRowUW(table As TableDef, number As numberstyle, title As String, Values() As Double, Optional style As TableItem = Nothing,
                           Optional nansymbol As String = "n.def.")
        ' Starten
        Dim row As TableRow = table.AddRow()
        row.AddCell() ' managt den Abstand des Titels zum Rand durch Erzeugung einer leeren Zelle
        row.keeptogether = True

        If style IsNot Nothing Then row.CopyProperties(style)
        row.AddCell(title, False).align = ContentAlignment.MiddleLeft
        If Values Is Nothing OrElse Values.Length = 0 Then
            row.AddCell().colspan = span - 1
        Else
            ' Values
            Dim cell As TableCell
            For Each v In Values
                If Double.IsNaN(v) Then
                    row.AddCell(nansymbol, False)
                Else
                    cell = row.AddCell(teldarel.common.numberformat.format(v, number, doc.Currency, -1, False), False)
                    If v < 0 Then cell.textcolor = Color.Red
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads member by reflection from each model's runtime type and uses the first match. A method
    ''' is invoked without arguments, a property is read without an index, and the ToString result
    ''' is shown. Any other member kind, or no match, yields an empty cell.
    ''' </summary>
    Protected Sub AddRowUwStr(table As TableDef, title As String, member As String, Optional style As TableItem = Nothing, Optional nansymbol As String = "n.def.")
        ' Starten
        Dim row As TableRow = table.AddRow()
        row.keeptogether = True
        row.AddCell() ' managt den Abstand des Titels zum Rand durch Erzeugung einer leeren Zelle
        If style IsNot Nothing Then row.CopyProperties(style)
        row.AddCell(title, False).align = ContentAlignment.MiddleLeft
        If member = "" Then
            row.AddCell().colspan = span - 1
        Else
            ' Values
            Dim val As String
            Dim mis() As System.Reflection.MemberInfo
            For Each w In uw
                mis = w.GetType.GetMember(member)
                val = String.Empty
                If mis.Length > 0 Then
                    If mis(0).MemberType = Reflection.MemberTypes.Method Then val = CType(mis(0), Reflection.MethodInfo).Invoke(w, Nothing).ToString
                    If mis(0).MemberType = Reflection.MemberTypes.Property Then val = CType(mis(0), Reflection.PropertyInfo).GetValue(w, Nothing).ToString
                End If
                row.AddCell(val, False)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Header row with one centred caption per model, taken from the document's alternative name
    ''' for that model's alternative number.
    ''' </summary>
    Protected Sub AddTitleRow(table As TableDef, Optional title As String = "", Optional style As TableItem = Nothing)
        Dim row As TableRow = table.AddRow()
        row.isheader = True
        row.keeptogether = True
        row.AddCell()
        If style IsNot Nothing Then row.CopyProperties(style)
        row.AddCell(title, False).align = ContentAlignment.MiddleLeft
        ' Alternativen übergeben, wenn mehr als drei dann weitere Eintrag: Title | Planung | IST verschieben
        For Each w In uw
            row.AddCell(doc.AlternativeNames.NumberToName(w.ms.Alternative, Nothing), False).align = ContentAlignment.MiddleCenter
        Next
    End Sub


    ''' <summary>
    ''' Separator row whose single cell spans all span columns.
    ''' </summary>
    Protected Sub AddEmptyRow(table As TableDef)
        Dim row As TableRow = table.AddRow()
        row.AddCell(" ", False).colspan = span
    End Sub
#End Region

    ''' <summary>
    ''' Subclasses add their rows here; printing is passed on from the render arguments.
    ''' </summary>
    Protected MustOverride Sub CreateContent(printing As Boolean)
End Class 'RenderKennzahlen
