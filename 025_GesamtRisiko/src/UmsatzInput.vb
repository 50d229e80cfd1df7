Imports System.Globalization
' Imports BaseData.Risk

Public Class UmsatzInput


    ''' <summary>
    ''' The transparent style is enabled before BackColor is set, because a control that does not
    ''' support transparent back colours rejects Color.Transparent.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.BackColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' Writes the same currency text to all four cur labels.
    ''' </summary>
    Public Sub setcurrency(ByVal text As String)
        cur1.Text = text
        cur2.Text = text
        cur3.Text = text
        cur4.Text = text
    End Sub

    ''' <summary>
    ''' Carries no data, so handlers call GetValue to read the current numbers.
    ''' </summary>
    Public Event ContentChanged()

    ''' <summary>
    ''' Fires on every edit of any of the four boxes, including the text written by SetValue.
    ''' </summary>
    Private Sub Value_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        Fixkosten.TextChanged, _
        Umsatz.TextChanged, _
        Eigenkapital.TextChanged, _
        Fremdkapital.TextChanged
        RaiseEvent ContentChanged()
    End Sub

    Public Sub SetValue(ByVal data As GRData)
        ' The "N" format uses the current culture, so 1234.5 shows as "1,234.50" under en-US and
        ' parses back with NumberStyles.Number.
        Umsatz.Text = data.umsatz.ToString("N")
        Fixkosten.Text = data.fixkosten.ToString("N")
        Eigenkapital.Text = data.eigenkapital.ToString("N")
        Fremdkapital.Text = data.fremdkapital.ToString("N")
    End Sub

    Public Sub GetValue(ByVal data As GRData)
        Dim dresult As Double
        ' Nothing selects the current culture; text that fails to parse leaves that field
        ' unchanged instead of zeroing it.
        If Double.TryParse(Umsatz.Text, NumberStyles.Number, Nothing, dresult) Then data.umsatz = dresult
        If Double.TryParse(Fixkosten.Text, NumberStyles.Number, Nothing, dresult) Then data.fixkosten = dresult
        If Double.TryParse(Eigenkapital.Text, NumberStyles.Number, Nothing, dresult) Then data.eigenkapital = dresult
        If Double.TryParse(Fremdkapital.Text, NumberStyles.Number, Nothing, dresult) Then data.fremdkapital = dresult
    End Sub


End Class
