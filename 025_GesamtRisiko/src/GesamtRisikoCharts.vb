' Builds a five-slot risk chart and two report tables for an overall-risk view.
' GesamtRisikoChart.update turns two values from the document's risk inventory (categories L and
' M) and the GRData figures into levels 1 to 5. It stores them as points and box texts in row 0
' and returns an advice sentence. DrawChart paints these as boxes over a banded gradient, joined
' by a bracket, plus, dots and an equals sign, so the row reads as (L + M) · cost structure ·
' finance structure = total. The two table renderers each need SetData before RenderTable.
Imports Evdavik.Elements.Chart
Imports System.Drawing
Imports Evdavik.Algebra
Imports Evdavik.Elements.Table
Imports System.Drawing.Drawing2D
Imports Evdavik.BaseData
Imports teldarel.data
Imports teldarel.common
Imports norlebex.Risiken
Imports Evdavik.Aggr

''' <summary>
''' Keeps one row of five points whose Y values run from 1 to 5; DrawChart's signs and brackets
''' assume exactly these five slots.
''' </summary>
Public Class GesamtRisikoChart
    Inherits BarChart
    ''' <summary>
    ''' Colour stops for the background, from coral at 0 to light green at 1; the near-equal stop
    ''' pairs at 0.33/0.34 and 0.66/0.67 make three almost hard-edged bands.
    ''' </summary>
    Protected blend() As BlendPosition


    ''' <summary>
    ''' The Y scale runs 0 to 6 with labelled ticks only at 1, 3 and 5, and the X ticks sit at slot
    ''' centres 0.5 to 4.5; a box at level 1, 3 or 5 lines up with OK, gefährdet or kritisch.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Both constructors call init, so the blend arrays are set whichever one is used.
        Call init()
        MyBase.AddRow(New BarChartRow)
        MyBase.Row(0).Length = 5
        MyBase.SetYScale(0, 6, 1)


        MyBase.YAxis.Titel.Text = String.Empty
        MyBase.YAxis.ticklabels.Clear()
        MyBase.XAxis.ticklabels.Add(0.5, "Leistungsr.")
        MyBase.XAxis.ticklabels.Add(1.5, "Marktrisiken")
        MyBase.XAxis.ticklabels.Add(2.5, "Kostenstrukturr.")
        MyBase.XAxis.ticklabels.Add(3.5, "Finanzstrukturr.")
        MyBase.XAxis.ticklabels.Add(4.5, "Gesamtrisiko")
        MyBase.XAxis.minvalue = 0
        MyBase.XAxis.maxvalue = 5

        MyBase.YAxis.ticklabels.Clear()
        MyBase.YAxis.ticklabels.Add(1, "OK")
        MyBase.YAxis.ticklabels.Add(3, "gefährdet")
        MyBase.YAxis.ticklabels.Add(5, "kritisch")
        MyBase.YAxis.maxvalue = 5

        MyBase.XAxis.Titel.Text = ""
        MyBase.XAxis.witharrow = False
        MyBase.YAxis.witharrow = False
    End Sub

    ''' <summary>
    ''' Rows and tick labels are left to the caller; only the colour arrays are set here.
    ''' </summary>
    Sub New(ByVal titel As TitelDef, ByVal XAxis As XAxisDef, ByVal YAxis As YAxisDef, ByVal chartbackground As System.Drawing.Color)
        MyBase.New(titel, XAxis, YAxis, chartbackground)
        Call init()
    End Sub

    Protected Sub init()
        blend = New BlendPosition() {New BlendPosition(Color.Coral, 0), New BlendPosition(Color.Orange, 0.33), New BlendPosition(Color.Yellow, 0.34), New BlendPosition(Color.YellowGreen, 0.66), New BlendPosition(Color.Green, 0.67), New BlendPosition(Color.LightGreen, 1)}
        ' colors is inherited; BarBrush uses it as a horizontal grey-to-white shading for every
        ' box.
        colors = New BlendPosition() {New BlendPosition(Color.DarkGray, 0), New BlendPosition(Color.WhiteSmoke, 1)}
    End Sub

    Protected Overrides Sub DrawChartBackground(ByVal g As System.Drawing.Graphics)
        Using bg As Brush = BlendBrush(blend, chartrect, LinearGradientMode.Vertical)
            g.FillRectangle(bg, chartrect)
        End Using
    End Sub

    ''' <summary>
    ''' Ignores value, so every box gets the same shading; DrawChart disposes the returned brush, so
    ''' it must be one the caller owns.
    ''' </summary>
    Protected Overrides Function BarBrush(ByVal value As Double, ByVal r As RectangleF) As Brush
        Return BlendBrush(colors, r, LinearGradientMode.Horizontal)
    End Function

    ''' <summary>
    ''' Rewrites row 0's points and texts, the tick labels and the fonts, so it must run before
    ''' rendering; returns the advice text for the total level.
    ''' </summary>
    Public Function update(ByVal data As GRData, ByVal doc As Evdavik.Documents.IDocument) As String
        Dim params As teldarel.data.IRisikoOptions = SimOptions.RisikoOptions
        ' Five weights passed to GesamtRisiko; the first two are 0 and the other three come from
        ' the risk options.
        Dim PoD As Single() = New Single() {0, 0, params.PoDRelevanz3, params.PoDRelevanz4, params.PoDRelevanz5}

        Dim inventar As teldarel.data.Risikoinventar = doc.Get(Of teldarel.data.Risikoinventar)(RI.Risikoinventar)
        ' Without an inventory, both values stay 0 and map to the lowest level.
        Dim pod_l As Double = 0
        Dim pod_m As Double = 0
        If (inventar IsNot Nothing) Then
            pod_l = inventar.GesamtRisiko(PoD, "L")
            pod_m = inventar.GesamtRisiko(PoD, "M")
        End If
        Dim l As Integer
        ' Upper bounds 0.003, 0.006, 0.015 and 0.05 give levels 0 to 4; for example, 0.01 gives l
        ' = 2, drawn at height 3 and labelled 3.
        If pod_l < 0.003 Then
            l = 0
        ElseIf pod_l < 0.006 Then
            l = 1
        ElseIf pod_l < 0.015 Then
            l = 2
        ElseIf pod_l < 0.05 Then
            l = 3
        Else
            l = 4
        End If
        Dim m As Integer
        ' Same bounds as for l, applied to the M value.
        If pod_m < 0.003 Then
            m = 0
        ElseIf pod_m < 0.006 Then
            m = 1
        ElseIf pod_m < 0.015 Then
            m = 2
        ElseIf pod_m < 0.05 Then
            m = 3
        Else
            m = 4
        End If

        ' Fixed costs over revenue, clamped to 0..100; it stays a fraction, so 30,000 over 100,000
        ' gives 0.3, which the percent format shows as 30%.
        Dim fix_proz As Double = Math.Max(0, Math.Min(100, data.fixkosten / data.umsatz))
        ' Debt over equity, clamped to 0..100, plus 1; debt 150 and equity 100 give 2.5.
        Dim f_eka As Double = Math.Max(0, Math.Min(100, data.fremdkapital / data.eigenkapital)) + 1
        ' l + m + 2 equals the sum of the two displayed levels (l+1)+(m+1); with l=2, m=1, ratio
        ' 0.3 and f_eka 2.5, gesamt is 5 × 0.3 × 2.5 = 3.75.
        Dim gesamt As Double = (l + m + 2) * fix_proz * f_eka

        ' Math.Min and Math.Max pass NaN through; gesamt was already computed from such a value,
        ' so it is reset here as well.
        If Double.IsNaN(fix_proz) Then fix_proz = 0
        If Double.IsNaN(f_eka) Then f_eka = 0
        If Double.IsNaN(gesamt) Then gesamt = 0

        XAxis.ticklabels(2.5) = String.Format("Kostenstrukturrisiko{0}(Fixkostenanteil{0}am Umsatz)", vbCrLf)
        ' The percent text must be set before the next line overwrites fix_proz with its level.
        Me.Row(0).Text(2) = fix_proz.ToString("0.#%")

        ' Turns the fraction into a level from 0 to 4 in steps of 0.2: 0.3 gives Floor(1.5) = 1,
        ' and 0.8 or more gives 4.
        fix_proz = Math.Min(4, Math.Floor(fix_proz * 5))

        Dim ev_kund As Integer
        ' f_eka is at least 1, so level 0 means a ratio below 1.5 before the +1; 2.5 itself
        ' already falls into level 1.
        If f_eka < 2.5 Then
            ev_kund = 0
        ElseIf f_eka < 4 Then
            ev_kund = 1
        ElseIf f_eka < 5.5 Then
            ev_kund = 2
        ElseIf f_eka < 7 Then
            ev_kund = 3
        Else
            ev_kund = 4
        End If
        Dim total As Integer
        ' Bounds 7, 13, 19 and 25 on gesamt: 3.75 gives 0, while l=m=4 with ratio 0.5 and f_eka 6
        ' gives 10 × 0.5 × 6 = 30, level 4.
        If gesamt < 7 Then
            total = 0
        ElseIf gesamt < 13 Then
            total = 1
        ElseIf gesamt < 19 Then
            total = 2
        ElseIf gesamt < 25 Then
            total = 3
        Else
            total = 4
        End If

        ' X is the slot index and Y is the level plus 1, so every box lands between 1 and 5 on the
        ' 0 to 6 scale.
        Me.Row(0)(0) = New PointF(0, l + 1)
        Me.Row(0)(1) = New PointF(1, m + 1)
        Me.Row(0)(2) = New PointF(2, fix_proz + 1)
        Me.Row(0)(3) = New PointF(3, ev_kund + 1)
        Me.Row(0)(4) = New PointF(4, total + 1)

        ' Texts show the two relevance levels and the raw f_eka and gesamt values; slot 2 already
        ' holds the percent text.
        Me.Row(0).Text(0) = CStr(l + 1)
        Me.Row(0).Text(1) = CStr(m + 1)
        Me.Row(0).Text(3) = f_eka.ToString("0.0")
        Me.Row(0).Text(4) = gesamt.ToString("0.0")

        XAxis.ticklabels(0.5) = String.Format("Leistungsrisiko{0}(Relevanz)", vbCrLf)
        XAxis.ticklabels(1.5) = String.Format("Marktrisiko{0}(Relevanz)", vbCrLf)
        XAxis.ticklabels(3.5) = String.Format("Finanzstrukturisiko{0}(Verschuldungsgrad+1)", vbCrLf)
        XAxis.ticklabels(4.5) = String.Format("Gesamtrisiko{0}(Gesamtrisikoindikator)", vbCrLf)

        XAxis.tickfont = New Font("Verdana", 8.25!)
        YAxis.tickfont = New Font("Verdana", 8.25!)

        ' Ordered from the lowest to the highest total level; total is always 0 to 4, so the index
        ' stays in range.
        Dim risiken1 As String() = New String() {
            "Sie können sich erlauben, eine chancenorientierte Strategie zu verfolgen, die auch mit einem größeren Risikoumfang verbunden sein kann.",
            "Sie können sich erlauben, eine chancenorientierte Strategie zu verfolgen, die auch mit einem etwas größeren Risikoumfang verbunden sein kann.",
            "Gesamtrisikoumfang und Risikotragfähigkeit halten sich die Waage.",
            "Die Eigenkapitalausstattung sollte erhöht und /oder die Risiken reduziert werden.",
            "Die Eigenkapitalausstattung muss deutlich erhöht werden und die Risiken sollten reduziert werden, weil sich hier eine extreme Insolvenzgefährdung mit negativer Auswirkungen auf Ihr Rating zeigt."
        }

        Return risiken1(total)
    End Function

    ''' <summary>
    ''' Draws each point as a 40-pixel-high box centred on its scaled Y value rather than as a bar
    ''' rising from the axis.
    ''' </summary>
    Protected Overrides Sub DrawChart(ByVal g As System.Drawing.Graphics)
        Call DrawChartBackground(g)
        Call HorzGrid(g)
        Call VertGrid(g)

        ' Only the background and grids are drawn when row 0 has no points.
        If m_chartrows(0).Length <= 0 Then
            Exit Sub
        End If

        ' Vertical band between the scaled Y maximum and minimum; its width is replaced by the
        ' slot width below.
        Dim r As System.Drawing.RectangleF = New RectangleF(chartrect.Left, chartrect.Top + YAxis.ScaleValue(YAxis.maxvalue), chartrect.Width, YAxis.ScaleValue(YAxis.minvalue) - YAxis.ScaleValue(YAxis.maxvalue))

        If r.IsEmpty Then
            r = chartrect
        End If
        Dim fillbrush As Brush
        Dim w As Single
        ' The axis width less its top gap, shared equally among the points; distance is a fifth of
        ' it, split half on each side of a box.
        w = (XAxis.width - XAxis.topgap) / m_chartrows(0).Length

        r.Width = w

        Dim distance As Single = w / 5
        Dim lastleft As Single = chartrect.Left

        Dim f60 As Font = New Font("Verdana", 20, FontStyle.Regular)

        Dim sf As StringFormat = New StringFormat()
        sf.LineAlignment = StringAlignment.Center
        sf.Alignment = StringAlignment.Center

        Using b As SolidBrush = New SolidBrush(Color.FromArgb(128, 0, 0, 0))
            Using p As Pen = New Pen(b, 2)

                Dim f As Single
                ' The + falls on the boundary before slot 1 and the = before slot 4, each at the
                ' mean of the neighbouring box tops plus 20, which is mid-box.
                Dim signs As String() = New String() {"", "+", "", "", "="}

                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

                Dim lasttop As Single

                For f = 0 To m_chartrows(0).Length - 1
                    fillbrush = BarBrush(m_chartrows(0)(f).Y, r)
                    ' The top sits 20 pixels above the scaled value with a height of 40, so the
                    ' box centre marks the value; Math.Max lifts negative values to 0.
                    Dim p_bar As RectangleF = New RectangleF(lastleft + distance / 2, chartrect.Top + YAxis.ScaleValue(Math.Max(0, m_chartrows(0)(f).Y)) - 20, w - distance, 40)

                    If Not r.IsEmpty Then
                        g.FillRectangle(fillbrush, p_bar)
                        g.DrawRectangle(Pens.Black, Rectangle.Round(p_bar))
                        If m_chartrows(0).Text(CInt(f)) <> "" Then
                            Using fbar As Font = New Font("Verdana", 10, FontStyle.Bold)
                                g.DrawString(m_chartrows(0).Text(CInt(f)), fbar, Brushes.Black, p_bar, sf)
                            End Using

                        End If
                    End If

                    ' lasttop is still 0 at slot 0, but that slot's sign is empty.
                    If f < signs.Length Then
                        g.DrawString(signs(f), f60, b, lastleft, (lasttop + p_bar.Top) / 2 + 20, sf)
                    End If

                    ' Opening bracket: a vertical line at the left of slot 0, with arcs at both
                    ' ends.
                    If f = 0 Then
                        g.DrawLine(p, lastleft + distance / 4, chartrect.Top + 20, lastleft + distance / 4, chartrect.Bottom - 20)
                        g.DrawArc(p, lastleft + distance / 4, chartrect.Top + 10, 20, 20, 180, 90)
                        g.DrawArc(p, lastleft + distance / 4, chartrect.Bottom - 30, 20, 20, 90, 90)
                    End If

                    ' Advancing here puts the drawings below on the right edge of the current
                    ' slot.
                    lastleft = lastleft + w

                    ' Closing bracket right of slot 1, plus a dot on the boundary to slot 2, at
                    ' the mean of the slot 0 and slot 1 box tops.
                    If f = 1 Then
                        g.DrawLine(p, lastleft - distance / 4, chartrect.Top + 20, lastleft - distance / 4, chartrect.Bottom - 20)
                        g.DrawArc(p, lastleft - distance / 4 - 20, chartrect.Top + 10, 20, 20, 270, 90)
                        g.DrawArc(p, lastleft - distance / 4 - 20, chartrect.Bottom - 30, 20, 20, 0, 90)
                        g.FillEllipse(b, lastleft - 2, (lasttop + p_bar.Top) / 2 - 2 + 20, 6, 6)
                    End If

                    ' Second dot, on the boundary between slots 2 and 3.
                    If f = 2 Then
                        g.FillEllipse(b, lastleft - 2, (lasttop + p_bar.Top) / 2 - 2 + 20, 6, 6)
                    End If

                    lasttop = p_bar.Top
                    fillbrush.Dispose()
                Next
            End Using
        End Using
        f60.Dispose()
        sf.Dispose()
    End Sub

    ''' <summary>
    ''' The Y axis is rendered twice: at height 100 to fix its width, so the title and X axis get
    ''' what remains after axis and legend, then at the first-page height minus X axis and title,
    ''' capped at 200. The chart rectangle and all locations depend on these sizes, so the call
    ''' order matters.
    ''' </summary>
    Public Overrides Sub render(ByVal g As Graphics, ByVal pagewidth As Single, ByVal firstpageheight As Single, ByVal defaultpageheight As Single, Optional ByVal printing As Boolean = False)
        Me.Legende.render(g)
        YAxis.render(g, 100)

        titel.render(g, pagewidth - YAxis.width - Legende.width, False)
        XAxis.render(g, pagewidth - YAxis.width - Legende.width)

        YAxis.render(g, Math.Min(firstpageheight - XAxis.height - titel.height, 200))
        m_ChartRect = New RectangleF(YAxis.width, titel.height, XAxis.width, YAxis.height)

        titel.Location = New PointF(YAxis.width, 0)
        YAxis.Location = New PointF(0, titel.height)
        XAxis.Location = New PointF(YAxis.width, titel.height + YAxis.height)

        ' Each axis is placed where the other axis's cross value scales to.
        XAxis.axisposition = YAxis.ScaleValue(YAxis.axiscross) - YAxis.height
        YAxis.axisposition = XAxis.ScaleValue(XAxis.axiscross)
        Legende.Location = New PointF(chartrect.Right, 0)
    End Sub
End Class

''' <summary>
''' Renders a two-column table of the four GRData amounts, formatted by the given currency.
''' </summary>
Public Class RenderFinanzzahlen
    Inherits Evdavik.Render.TableRenderInfo
    Dim data As GRData
    Dim currency As teldarel.common.currency

    Public Sub New()
        MyBase.HorzCenterOnPage = True
    End Sub

    Public Overrides Sub RenderTable(ByVal r As Evdavik.Render.RenderLayoutArgs)
        ' SetData must run first; only data is checked here.
        If data Is Nothing Then Throw New ArgumentNullException("RenderFinanzzahlen-data")

        Table = New Evdavik.Elements.Table.TableDef
        Dim tr As Evdavik.Elements.Table.TableRow = Table.AddRow(New Evdavik.Elements.Table.TableRow)
        tr.CopyProperties(Evdavik.Elements.Table.TableStyles.Header)
        tr.AddCell("Finanzinformationen").colspan = 2
        tr.isheader = True

        RenderLine(Table, "Fixkosten", (currency.format(data.fixkosten)))
        RenderLine(Table, "Umsatz", currency.format(data.umsatz))
        RenderLine(Table, "Eigenkapital", currency.format(data.eigenkapital))
        RenderLine(Table, "Fremdkapital", currency.format(data.fremdkapital))

        TableStyles.DefaultTableFrame(Table)
        Table.KeepAllTogether()
        Table.Columns(0).minwidth = 150
        Table.Columns(1).minwidth = 100
        Table.Render(r.g)
    End Sub

    ''' <summary>
    ''' A Nothing value becomes an empty cell, and spaces around the formatted text are trimmed
    ''' before it is right-aligned.
    ''' </summary>
    Private Sub RenderLine(ByVal table As Evdavik.Elements.Table.TableDef, ByVal name As String, ByVal content As String)
        If content Is Nothing Then content = String.Empty
        content = content.Trim()

        Dim tr As Evdavik.Elements.Table.TableRow = table.AddRow()
        tr.AddCell(name)
        tr.AddCell(content).align = ContentAlignment.MiddleRight
    End Sub

    Public Sub SetData(ByVal data As GRData, ByVal currency As teldarel.common.currency)
        Me.data = data
        Me.currency = currency
    End Sub
End Class

''' <summary>
''' Lists L and M category risks with relevance 3 or more, adding a footnote when any hint appears
''' and a red warning when the relevance data reports a value error.
''' </summary>
Public Class RenderGesamtRisikoMarkt
    Inherits Evdavik.Render.TableRenderInfo
    Dim unt As GRData
    Dim data As List(Of RisikoLegende)
    Dim doc As RDoc

    Public Sub New()
    End Sub

    Public Overrides Sub RenderTable(ByVal r As Evdavik.Render.RenderLayoutArgs)
        ' The guard checks unt, while data and doc are used directly.
        If unt Is Nothing Then Throw New ArgumentNullException("RenderRisikouebersicht-data")
        Dim rendered As Boolean = False


        Table = New Evdavik.Elements.Table.TableDef()
        Table.align = ContentAlignment.TopLeft
        Dim tr As Evdavik.Elements.Table.TableRow = Table.AddRow()
        tr.CopyProperties(Evdavik.Elements.Table.TableStyles.Title)
        tr.AddCell("Risiken der Gesamtrisikoposition").colspan = 3

        tr = Table.AddRow()
        tr.CopyProperties(Evdavik.Elements.Table.TableStyles.Header)
        tr.align = ContentAlignment.MiddleCenter
        tr.AddCell("Kategorie")
        tr.AddCell("Risikobezeichnung")
        tr.AddCell("Relevanz")

        Dim info As Boolean = False
        For Each l As RisikoLegende In data
            ' And/Or evaluate both sides, so every legend entry needs a category even when its
            ' relevance is below 3.
            If l.relevanz >= 3 And (l.kategorie.sign = "L" Or l.kategorie.sign = "M") Then
                tr = Table.AddRow(New Evdavik.Elements.Table.TableRow())
                tr.AddCell(l.kategorie.bezeichnung)
                tr.AddCell(l.risk.bezeichnung())
                Dim hint As String
                ' A non-empty hint is appended to the relevance number and triggers the (*)
                ' footnote row.
                If l.hint <> "" Then
                    hint = l.hint
                    info = True
                Else
                    hint = String.Empty
                End If
                ' After the filter, only relevances above 5 reach the else branch, which shows the
                ' hint alone.
                If l.relevanz > 0 And l.relevanz <= 5 Then
                    tr.AddCell(CStr(l.relevanz) & hint).align = ContentAlignment.MiddleCenter
                Else
                    tr.AddCell(hint)
                End If
                rendered = True
            End If
        Next
        If info Then
            tr = Table.AddRow(New Evdavik.Elements.Table.TableRow())
            tr.AddCell("(*) Die Relevanz nach Relevanzskala stimmt nicht mit Ihrer Bewertung überein").colspan = 4
        End If

        ' Added whenever the relevance scale reports a value error, whether or not any risk row
        ' was added.
        If doc.doc.Get(Of teldarel.data.RisikoRelevanz)(RI.Risikorelevanz).werterror() Then
            tr = Table.AddRow(New Evdavik.Elements.Table.TableRow())
            Dim cell = tr.AddCell("! Die Relevanzen können nicht verifziert werden, da das Betriebsergebnis in der Relevanzskala nicht eingegeben wurde")
            cell.colspan = 4
            cell.textcolor = Color.Red
            cell.bold = True
        End If

        Table.Columns(0).maxwidth = 300
        Table.Columns(1).maxwidth = 300
        TableStyles.DefaultTableFrame(Table)
        Table.Render(r.g)
        Table.usefullwidth(r.g, CInt(r.pagewidth))

        ' With no matching risk, the filled table is replaced by an empty TableDef and rendered
        ' again, so the title, header and notes are dropped.
        If rendered = False Then
            Table = New Evdavik.Elements.Table.TableDef
            Table.Render(r.g)
        End If
    End Sub

    ''' <summary>
    ''' Stores the references only; call before RenderTable.
    ''' </summary>
    Public Sub SetData(ByVal data As List(Of teldarel.data.RisikoLegende), ByVal unt As GRData, ByVal doc As RDoc)
        Me.data = data
        Me.unt = unt
        Me.doc = doc
    End Sub
End Class
