' Plots one risk-return point as a shaded ball on a tinted plot area, with dashed horizontal
' reference lines. setdata reads the point and the line1 level from the document's UWParameter for
' one alternative. It stores the point in m_data for drawing and copies it into row 0 of the base
' chart before rescaling the y axis. DrawChart then maps values through the axes' ScaleValue into
' chartrect, so only the background and border appear until setdata has added a point.
Imports Evdavik.Elements.Chart

Public Class RRProfilChart
  Inherits Evdavik.Elements.Chart.ChartDef
  Protected Class pointdata
    Public x, y As Single
    Public radius As Single
    Public Sub New(x As Single, y As Single)
      MyClass.x = x
      MyClass.y = y
      radius = 7
    End Sub
  End Class
  Protected m_data As New List(Of pointdata)
  Protected line1, line2 As Single
  ''' <summary>
  ''' printing only decides whether the title is set; the axes are configured the same either way.
  ''' </summary>
  Public Sub New(printing As Boolean)
    If printing = True Then
      Me.titel.Text = "Risiko-Rendite-Portfolio"
    End If
    CType(Me.XAxis, AxisDef).numberformat = teldarel.common.currency.percentnodigit
    CType(Me.YAxis, AxisDef).numberformat = teldarel.common.currency.percentnodigit
    ' These are only the starting scales: x from -5% to 20% and y from -10% to 30%, both in 5%
    ' steps. setdata scales y to the point, from zero, so a single point gives a range.
    SetXScale(-0.05, 0.2, 0.05)
    SetYScale(-0.1, 0.3, 0.05)
    CType(Me.YAxis, AxisDef).includezero = True
  End Sub
  Protected Overrides Sub DrawChart(g As System.Drawing.Graphics)
    ' Painting order matters: background, then border and dashed lines, then the ball, so the
    ' point stays on top.
    Using hintergrund As New System.Drawing.SolidBrush(Drawing.Color.FromArgb(247, 232, 213))
      g.FillRectangle(hintergrund, Me.chartrect)
    End Using
    g.DrawRectangle(Drawing.Pens.Black, chartrect.X, chartrect.Y, chartrect.Width, chartrect.Height)
    Dim linienFarbe As New Drawing.Pen(Drawing.Color.Gray)
    linienFarbe.DashStyle = Drawing.Drawing2D.DashStyle.Dash
    ' A reference line is skipped when it is NaN or at or above the y-axis maximum.
    If Single.IsNaN(line1) = False And line1 < CType(Me.YAxis, AxisDef).maxvalue Then
      g.DrawLine(linienFarbe, chartrect.Left, chartrect.Top + Me.YAxis.ScaleValue(line1), chartrect.Right, chartrect.Top + Me.YAxis.ScaleValue(line1))
    End If
    If Single.IsNaN(line2) = False And line2 < CType(Me.YAxis, AxisDef).maxvalue Then
      g.DrawLine(linienFarbe, chartrect.Left, chartrect.Top + Me.YAxis.ScaleValue(line2), chartrect.Right, chartrect.Top + Me.YAxis.ScaleValue(line2))
    End If
    linienFarbe.Dispose()
    For Each pnt As pointdata In m_data
      ' The rectangle is centred on the scaled point: with radius 7 and a scaled position of (100,
      ' 50) it spans 93 to 107 across and 43 to 57 down, inside chartrect.
      Dim rect As New System.Drawing.RectangleF(Me.chartrect.Left + Me.XAxis.scalevalue(pnt.x) - pnt.radius, Me.chartrect.Top + Me.YAxis.ScaleValue(pnt.y) - pnt.radius,
              2 * pnt.radius, 2 * pnt.radius)
      Dim ball As New Evdavik.Elements.Chart.Ball(Drawing.Color.Orange, Drawing.Color.Red)
      ball.Draw(g, rect)
    Next
  End Sub
  Public Sub setdata(unt As UWDocument, alternative As Int32)
    m_data.Clear()
    Dim li As New pointdata(unt.UWParameter.XValue(unt, 0, alternative), unt.UWParameter.YValue(unt, alternative))
    If Single.IsNaN(li.x) = False And Single.IsNaN(li.y) = False Then
      m_data.Add(li)
      If Me.RowCount = 0 Then
        Dim erow As New BarChartRow
        Me.AddRow(erow)
      End If
      Me.Item(0).Length = 1
      Me.Item(0).Item(0) = New System.Drawing.PointF(li.x, li.y)
    End If
    CType(Me.YAxis, AxisDef).Titel.Text = unt.UWParameter.YAxisName
    CType(Me.XAxis, AxisDef).Titel.Text = unt.UWParameter.XAxisName
    line1 = CType(unt.UWParameter.rlz, Single)
    Me.ScaleYAxis()
  End Sub

End Class
