' Draws a rating as a ball placed along a horizontal track inside a table cell. The constructor
' snaps values that miss the range by rounding noise and stores the fixed state. Render sizes the
' cell to one ball plus padding and widens the column if needed. Draw then paints background,
' frames, track and ball.
Imports Evdavik.Elements.Chart
Imports Evdavik.Elements.Table

''' <summary>
''' Table cell showing a rating as a ball on a horizontal scale from minvalue to maxvalue
''' (VB form of 033's norlebex.GFAnalyse.RatingCell; showtrack draws the scale line also for
''' unrated (NaN) values).
''' </summary>
Public Class RatingCell
    Inherits TableCell

    Private ReadOnly m_ball As Ball
    Private ReadOnly m_value As Single
    Private ReadOnly m_min As Single
    Private ReadOnly m_max As Single
    Private ReadOnly m_showtrack As Boolean
    Private ReadOnly m_diameter As Single

    Public Sub New(ByVal ball As Ball, ByVal value As Single, ByVal minvalue As Single, ByVal maxvalue As Single, ByVal showtrack As Boolean, Optional ByVal diameter As Single = 12)
        ' values just outside the range (float error) are put onto the bound
        If minvalue - value > 0 AndAlso minvalue - value < 0.0001 Then value = minvalue
        ' Snap rule: with range 1..7, a value of 0.99995 becomes 1, but 0.9 stays outside and is
        ' drawn as unrated.
        If maxvalue - value < 0 AndAlso maxvalue - value > -0.0001 Then value = maxvalue
        m_ball = ball
        m_value = value
        m_min = minvalue
        m_max = maxvalue
        m_showtrack = showtrack
        m_diameter = diameter
        LeftPadding = 10
        RightPadding = 10
    End Sub

    Public Overrides Sub Draw(ByVal g As Graphics, ByVal pos As Point)
        If brush IsNot Nothing Then g.FillRectangle(brush, pos.X, pos.Y, size.Width, size.Height)
        If TopFrame IsNot Nothing Then g.DrawLine(TopFrame, pos.X, pos.Y, pos.X + size.Width, pos.Y)
        If LeftFrame IsNot Nothing Then g.DrawLine(LeftFrame, pos.X, pos.Y, pos.X, pos.Y + size.Height)
        If RightFrame IsNot Nothing Then g.DrawLine(RightFrame, pos.X + size.Width, pos.Y, pos.X + size.Width, pos.Y + size.Height)
        If BottomFrame IsNot Nothing Then g.DrawLine(BottomFrame, pos.X, pos.Y + size.Height, pos.X + size.Width, pos.Y + size.Height)
        ' The track runs between ball centres, so a ball at either end stays inside the padding.
        Dim y As Single = pos.Y + size.Height / 2.0F
        Dim left As Single = pos.X + LeftPadding + m_diameter / 2
        Dim right As Single = pos.X + size.Width - RightPadding - m_diameter / 2
        ' NaN, out-of-range values and an empty range (min = max) count as unrated; the last case
        ' also keeps the division below from dividing by zero.
        Dim rated As Boolean = Not Single.IsNaN(m_value) AndAlso m_value >= m_min AndAlso m_value <= m_max AndAlso m_max <> m_min
        If m_showtrack OrElse rated Then g.DrawLine(Pens.DarkGray, left, y, right, y)
        If rated Then
            ' Example: width 100, padding 10, diameter 12 gives track 16..84 from pos.X; value 4
            ' on 1..7 gives 16 + 3*68/6 = 50, the middle.
            Dim x As Single = left + (m_value - m_min) * (right - left) / (m_max - m_min)
            m_ball.Draw(g, New RectangleF(x - m_diameter / 2, y - m_diameter / 2, m_diameter, m_diameter))
        End If
    End Sub

    Public Overrides Function Render(ByVal g As Graphics, ByVal width As TableColumnWidth) As Size
        ' With default diameter 12 and padding 10 the cell is 32 wide.
        size = New Size(CInt(Math.Round(m_diameter + LeftPadding + RightPadding)), CInt(Math.Round(m_diameter + TopPadding + BottomPadding)))
        ' The column only ever grows here, so a wider cell elsewhere in the column keeps its
        ' width.
        width.realwidth = Math.Max(width.realwidth, size.Width)
        Return size
    End Function
End Class
