''' <summary>
''' Shows four GRData figures as formatted numbers in labels, with four currency labels set
''' separately through setcurrency; the two calls are independent.
''' </summary>
Public Class UmsatzDisplay
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'Der Aufruf ist für den Komponenten-Designer erforderlich.
        InitializeComponent()

        ' make transparent for nicer updates
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        ' SetStyle must come first, because WinForms rejects a transparent BackColor unless
        ' SupportsTransparentBackColor is enabled.
        BackColor = Color.Transparent
    End Sub

    Public Sub setcurrency(ByVal text As String)
        cur1.Text = text
        cur2.Text = text
        cur3.Text = text
        cur4.Text = text
    End Sub

    Public Sub SetValue(ByVal data As GRData)
        ' The "N" format uses the current culture and two decimals, so 1234.5 shows as 1,234.50
        ' under en-US.
        Umsatz.Text = data.umsatz.ToString("N")
        Fixkosten.Text = data.fixkosten.ToString("N")
        Eigenkapital.Text = data.eigenkapital.ToString("N")
        Fremdkapital.Text = data.fremdkapital.ToString("N")
    End Sub

End Class
