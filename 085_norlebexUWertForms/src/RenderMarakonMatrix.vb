' Draws a market-growth versus return matrix. RMarakonChart fixes the x axis at -5% to 20% and the
' y axis at -10% to 30%. It shades the area above the line y = cash·x, places a ball for
' Wachstum.WachstumsrateUmsatz1 against the GKR_ROCE of Jahresabschluesse.letzter, and draws the
' demand-growth and WACC reference lines with the region letters A to G. RenderMarakonmatrix hosts
' the chart and keeps the year and alternative that SetData passes on to the WACC calculation.
' Year and Alternative must be set before setdata, and setdata must run before drawing so that the
' lines and tick labels exist.
Imports Evdavik
Imports Evdavik.Render
Imports Evdavik.Elements.Table
Imports norlebex.UWert
Imports teldarel.data
Imports norlebex.uprofil.data
Imports Evdavik.Elements.Chart
Imports Evdavik.Aggr

Public Class RMarakonChart
    Inherits ChartDef

    ''' <summary>
    ''' One plotted ball. x and y are in axis units, while radius is in pixels and fixed at 7, which
    ''' gives a 14-pixel square for the ball.
    ''' </summary>
    Protected Class pointdata
        Public x, y, radius As Single
        Public Sub New(x As Single, y As Single)
            Me.x = x
            Me.y = y
            radius = 7
        End Sub
    End Class

    ''' <summary>
    ''' Axis values of the WACC line (horzline) and the demand-growth line (vertline), set by
    ''' SetData. A NaN value suppresses both the line and its tick label.
    ''' </summary>
    Public horzline, vertline As Single

    Private m_data As Generic.List(Of pointdata)

    Public Sub New(printing As Boolean)
        Dim map As ILocalizeString = _CentralServices.Translator(Central.Instance)

        m_data = New Generic.List(Of pointdata)
        If printing Then Me.titel.Text = map("VC.Marakon-Matrix")
        Me.YAxis.Titel.Text = map("VC.Rendite")
        Me.XAxis.Titel.Text = map("VC.Marktwachstum")
        Me.XAxis.witharrow = False
        Me.YAxis.witharrow = False
        ' The ranges are set here and fixedscale is switched on, so the ScaleXAxis and ScaleYAxis
        ' overrides leave these ranges unchanged.
        SetXScale(-0.05, 0.2, 0)
        SetYScale(-0.1, 0.3, 0)
        XAxis.fixedscale = True
        YAxis.fixedscale = True
    End Sub
    Protected ReadOnly Property cash As Single
        Get
            Return UWExtension.cash
        End Get
    End Property
    Protected Overrides Sub DrawChart(g As System.Drawing.Graphics)
        g.FillRectangle(Brushes.White, Me.chartrect)
        g.DrawRectangle(Pens.Black, Me.chartrect.X, Me.chartrect.Y, Me.chartrect.Width, Me.chartrect.Height)

        'MarktumfeldLine

        Dim cf As Generic.List(Of PointF) = New Generic.List(Of PointF)
        ' The gray polygon is the part of the plot above the cash line. It starts at the top-left
        ' corner and adds the point where the line enters, on the left edge or the bottom. It then
        ' adds the point where the line leaves, on the right edge or the top, plus the top-right
        ' corner when the line exits through the right edge.
        cf.Add(New PointF(Me.chartrect.Left, Me.chartrect.Top))

        Dim tmp As Single = cash

        ' Example with cash = 1: -0.05 > -0.1, so the line enters on the left edge at y = -5%. At
        ' the right edge, 0.2 stays below 0.3, so the polygon is top-left, (left, -5%), (right,
        ' 20%), top-right.
        If tmp * Me.XAxis.minvalue > Me.YAxis.minvalue Then
            cf.Add(New PointF(Me.chartrect.Left, Me.YAxis.Bounds.Top + Me.YAxis.ScaleValue(tmp * Me.XAxis.minvalue)))
        Else
            cf.Add(New PointF(Me.chartrect.Left, Me.chartrect.Bottom))
            cf.Add(New PointF(Me.XAxis.Bounds.Left + Me.XAxis.ScaleValue(Me.YAxis.minvalue / tmp), Me.chartrect.Bottom))
        End If
        ' idx1 and idx2 mark the two polygon points that lie on the cash line; they are used for
        ' the black border line and for placing its label.
        Dim idx1 As Integer = cf.Count - 1
        Dim idx2 As Integer

        If tmp * Me.XAxis.maxvalue < Me.YAxis.maxvalue Then
            cf.Add(New PointF(Me.chartrect.Right, Me.YAxis.Bounds.Top + Me.YAxis.ScaleValue(tmp * Me.XAxis.maxvalue)))
            idx2 = cf.Count - 1
            cf.Add(New PointF(Me.chartrect.Right, Me.chartrect.Top))
        Else
            cf.Add(New PointF(Me.XAxis.Bounds.Left + Me.XAxis.ScaleValue(Me.YAxis.maxvalue / tmp), Me.chartrect.Top))
            idx2 = cf.Count - 1
        End If


        g.FillPolygon(Brushes.LightGray, cf.ToArray)
        g.DrawLine(Pens.Black, cf(idx1), cf(idx2))
        'MarktumfeldLineEnd
        'MarktumfeldLineText
        Dim mfl As New Font("Arial", 8, FontStyle.Regular)

        Dim gs As Drawing2D.GraphicsState = g.Save()
        ' Moves the origin to the line's start and rotates by the line's slope angle in pixel
        ' space. The label therefore runs along the line, starting at half the segment length.
        g.TranslateTransform(cf(idx1).X, cf(idx1).Y)
        g.RotateTransform(CSng(Math.Atan((cf(idx2).Y - cf(idx1).Y) / (cf(idx2).X - cf(idx1).X)) * 180 / Math.PI))
        g.DrawString("Free-Cash-Flow-Linie", mfl, Brushes.DimGray, CSng(Math.Sqrt((cf(idx2).Y - cf(idx1).Y) ^ 2 + (cf(idx2).X - cf(idx1).X) ^ 2) / 2), 0)
        g.Restore(gs)
        'MarktumfeldLineTextEnd
        Dim spc As SizeF = g.MeasureString("88", mfl)
        mfl.Dispose()
        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Center
        Dim i As Integer = 0
        For Each p As pointdata In m_data
            ' Values outside the fixed axes are clamped, so an out-of-range ball sits on the plot
            ' border instead of being drawn outside it.
            Dim px As Single = Math.Min(XAxis.maxvalue, Math.Max(XAxis.minvalue, p.x))
            Dim py As Single = Math.Min(YAxis.maxvalue, Math.Max(YAxis.minvalue, p.y))

            Dim rec As New RectangleF(Me.chartrect.Left + Me.XAxis.ScaleValue(px) - p.radius, Me.chartrect.Top + Me.YAxis.ScaleValue(py) - p.radius, 2 * p.radius, 2 * p.radius)
            Dim b As New Ball(Color.Orange, Color.Red)
            b.Draw(g, rec)
            If (rec.Height > spc.Height) Then
                rec.Y += CInt((rec.Height - spc.Height) / 2)
            End If
            If (rec.Height < spc.Height) Then
                rec.Y -= CInt((spc.Height - rec.Height) / 2)
                rec.Height = CInt(spc.Height)
            End If
            rec.X -= 50
            rec.Width += 100
            i += 1

        Next
        ' Grid and reference lines are drawn after the balls, so they lie on top of them.
        HorzGrid(g)
        VertGrid(g)
    End Sub
    Public Overrides Sub ScaleXAxis()
        ' With fixedscale set in the constructor, this branch is skipped and the fixed ranges
        ' stay.
        If Not XAxis.fixedscale Then
            XAxis.ticklabels.Clear()
            XAxis.maxvalue = 100
            XAxis.minvalue = 0

            XAxis.majortick = 0

        End If
    End Sub

    Public Overrides Sub ScaleYAxis()

        If Not YAxis.fixedscale Then
            YAxis.ticklabels.Clear()


        End If
    End Sub

    Public Sub SetData(doc As UWDocument, year As Integer, alternative As Integer)
        m_data.Clear()
        ' If either coordinate is NaN, no ball is added and m_data stays empty, so only the lines
        ' and shading are drawn.
        Dim p As New pointdata(CSng(doc.Wachstum.WachstumsrateUmsatz1), CSng(doc.Jahresabschluesse.letzter!GKR_ROCE))
        If Not (Single.IsNaN(p.x) Or Single.IsNaN(p.y)) Then m_data.Add(p)

        ScaleYAxis()
        ScaleXAxis()
        vertline = CSng(doc.UWParameter.Nachfragewachstumsrate)
        ' The WACC uses the same year and alternative that the hosting render info carries.
        horzline = CSng(doc.WACC(doc.Jahresabschluesse.letzter, False, year, alternative))


        ' Tick labels are rebuilt on each call: minimum, maximum and zero in 0.#% format, for
        ' example -0.1 gives -10% and 0.085 gives 8.5%. The indexer adds the WACC label, or
        ' replaces an existing label at the same value.
        YAxis.ticklabels.Clear()
        YAxis.ticklabels.Add(YAxis.minvalue, YAxis.minvalue.ToString("0.#%"))
        YAxis.ticklabels.Add(YAxis.maxvalue, YAxis.maxvalue.ToString("0.#%"))
        YAxis.ticklabels.Add(0, 0.ToString("0.#%"))
        If Not Single.IsNaN(Me.horzline) Then YAxis.ticklabels(Me.horzline) = String.Format("{0}={1:0.#%}", "WACC", Me.horzline)
        YAxis.topgap = 0

        XAxis.ticklabels.Clear()
        XAxis.ticklabels.Add(XAxis.minvalue, XAxis.minvalue.ToString("0.#%"))
        XAxis.ticklabels.Add(XAxis.maxvalue, XAxis.maxvalue.ToString("0.#%"))
        XAxis.ticklabels.Add(0, 0.ToString("0.#%"))
        If Not Single.IsNaN(Me.vertline) Then XAxis.ticklabels(Me.vertline) = Me.vertline.ToString("0.#%")
        XAxis.topgap = 0
        ' Both axes cross at their minimum values, so they sit on the bottom and left edges rather
        ' than passing through zero.
        XAxis.axiscross = XAxis.minvalue
        YAxis.axiscross = YAxis.minvalue
    End Sub

    ''' <summary>
    ''' Left empty so that no base horizontal grid is drawn; VertGrid draws every line instead.
    ''' </summary>
    Protected Overrides Sub HorzGrid(g As System.Drawing.Graphics)

    End Sub

    ''' <summary>
    ''' The cash line y = x·cash. CashRev below is its inverse and divides by cash.
    ''' </summary>
    Protected Function CashLine(x As Single) As Single
        Return x * cash
    End Function

    Protected Function CashRev(Y As Single) As Single
        Return Y / cash
    End Function

    ''' <summary>
    ''' True when the WACC line meets the cash line to the right of the demand-growth line. Example
    ''' with cash = 1, WACC 8% and demand growth 3%: 0.08 &gt; 0.03, so the region letters are
    ''' drawn; otherwise the red notice replaces them.
    ''' </summary>
    Protected Function ECondition() As Boolean
        Return CashRev(horzline) > vertline
    End Function

    Protected Overrides Sub VertGrid(g As System.Drawing.Graphics)

        Dim p As New Pen(Color.DarkGray, 0.5)
        p.DashStyle = Drawing2D.DashStyle.Dash

        Dim xpos As Single

        ' Draws dashed lines through zero on both axes, then solid WACC and demand-growth lines
        ' when they are not NaN.
        Dim ypos As Single = Me.chartrect.Y + Me.YAxis.ScaleValue(0)
        g.DrawLine(p, Me.chartrect.X, ypos, Me.chartrect.Right, ypos)
        xpos = Me.chartrect.Left + Me.XAxis.ScaleValue(0)

        g.DrawLine(p, xpos, Me.chartrect.Top, xpos, Me.chartrect.Bottom)

        If Not Single.IsNaN(horzline) Then
            ypos = Me.chartrect.Y + Me.YAxis.ScaleValue(horzline)
            g.DrawLine(Pens.Black, Me.chartrect.X, ypos, Me.chartrect.Right, ypos)

        End If

        If Not Single.IsNaN(vertline) Then
            xpos = Me.chartrect.Left + Me.XAxis.ScaleValue(vertline)
            g.DrawLine(Pens.Black, xpos, Me.chartrect.Top, xpos, Me.chartrect.Bottom)

        End If

        Dim rf As RectangleF

        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        Dim f As New Font("Arial", 10, FontStyle.Bold)
        If ECondition() Then
            ' Rectangles are built from chart-relative ScaleValue positions and then moved by
            ' chartrect.Location. A is centered in the area left of the demand line and above the
            ' WACC line. E is drawn at that area's lower-right corner, where the two lines cross.
            rf = New RectangleF(Me.XAxis.ScaleValue(Me.XAxis.minvalue), Me.YAxis.ScaleValue(Me.YAxis.maxvalue), Me.XAxis.ScaleValue(vertline), Me.YAxis.ScaleValue(horzline))
            rf.Offset(Me.chartrect.Location)
            g.DrawString("A", f, Brushes.Black, rf, sf)
            sf.Alignment = StringAlignment.Near
            sf.LineAlignment = StringAlignment.Near
            g.DrawString("E", f, Brushes.Black, rf.Right, rf.Bottom)

            ' D fills the band below the WACC line, down to halfway between the cash-line value at
            ' the demand-growth rate and the y minimum.
            rf = RectangleF.FromLTRB(Me.XAxis.ScaleValue(Me.XAxis.minvalue), Me.YAxis.ScaleValue(horzline), Me.XAxis.ScaleValue(vertline), Me.YAxis.ScaleValue((CashLine(vertline) + YAxis.minvalue) / 2))
            rf.Offset(Me.chartrect.Location)
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center
            g.DrawString("D", f, Brushes.Black, rf, sf)
            ' rf is already offset at this point, so only the new right and bottom edges add
            ' chartrect's position. G takes the rest of that column down to the bottom.
            rf = RectangleF.FromLTRB(rf.Left, rf.Bottom, Me.XAxis.ScaleValue(vertline) + Me.chartrect.X, Me.YAxis.ScaleValue(YAxis.minvalue) + Me.chartrect.Y)

            g.DrawString("G", f, Brushes.Black, rf, sf)

            ' A Single in an If is True when nonzero. B, C and F divide by cash through CashRev,
            ' so they are placed only when the slope is nonzero.
            If (cash) Then
                ' B spans from the demand line to the midpoint between the x maximum and the
                ' WACC/cash crossing, and from the top down to the cash line at that midpoint. C
                ' takes the area to its right, down to the WACC line.
                rf = RectangleF.FromLTRB(Me.XAxis.ScaleValue(vertline), Me.YAxis.ScaleValue(YAxis.maxvalue), Me.XAxis.ScaleValue((XAxis.maxvalue + CashRev(horzline)) / 2), Me.YAxis.ScaleValue(CashLine((XAxis.maxvalue + CashRev(horzline)) / 2)))
                rf.Offset(Me.chartrect.Location)
                g.DrawString("B", f, Brushes.Black, rf, sf)

                rf = RectangleF.FromLTRB(rf.Right, rf.Bottom, Me.XAxis.ScaleValue(XAxis.maxvalue) + Me.chartrect.X, Me.YAxis.ScaleValue(horzline) + Me.chartrect.Y)
                g.DrawString("C", f, Brushes.Black, rf, sf)


                ' F lies right of the WACC/cash crossing and below the cash-line value at the
                ' demand-growth rate, down to the bottom.
                rf = RectangleF.FromLTRB(Me.XAxis.ScaleValue(CashRev(horzline)), Me.YAxis.ScaleValue(CashLine(vertline)), Me.XAxis.ScaleValue(XAxis.maxvalue), Me.YAxis.ScaleValue(YAxis.minvalue))
                rf.Offset(Me.chartrect.Location)
                g.DrawString("F", f, Brushes.Black, rf, sf)
            End If
        Else
            sf.Alignment = StringAlignment.Near
            sf.LineAlignment = StringAlignment.Near
            g.DrawString("Modell langfristig nicht auswertbar, wenn die Quotient von WACC und Wachstum/Rendite-Verhältnis kleiner als Marktwachstum", f, Brushes.Red, Me.chartrect, sf)
        End If
        f.Dispose()
        p.Dispose()

    End Sub
End Class
Public Class RenderMarakonmatrix
    Inherits ChartRenderInfo
    Implements IAlternativeChild, IYearChild

    Public farben() As Color = {Color.White, Color.Yellow, Color.Red, Color.Orange, Color.Green, Color.Olive, Color.Blue, Color.DarkBlue, Color.Black}

    Private m_mix As Integer, m_year As Integer

    Public Sub New(printing As Boolean)

        ' setdata casts chart back to RMarakonChart, so chart must keep that type.
        chart = New RMarakonChart(printing)
        Me.ForcePageBreakBefore = True
    End Sub

    ''' <summary>
    ''' Uses the stored year and alternative, so both properties must be set before this call.
    ''' </summary>
    Public Sub setdata(doc As UWDocument)
        CType(chart, RMarakonChart).SetData(doc, m_year, m_mix)
    End Sub

    ''' <summary>
    ''' The alternative is kept in m_mix and passed to WACC as its alternative argument.
    ''' </summary>
    Public Property Alternative As Integer Implements IAlternativeChild.Alternative

        Get
            Return m_mix
        End Get

        Set(value As Integer)
            m_mix = value
        End Set

    End Property
    Public Property Year As Integer Implements IYearChild.Year

        Get
            Return m_year
        End Get

        Set(value As Integer)
            m_year = value
        End Set

    End Property
End Class
