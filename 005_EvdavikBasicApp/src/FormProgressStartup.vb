''' <summary>
''' Two forms that host a caller-supplied logo control during startup: FormProgressStartup adds a
''' progress bar, a step label and a themed logo, updated through SetProgress, while FormSplash
''' sizes itself exactly to the logo.
''' </summary>
Public Class FormProgressStartup
    Public Sub New(ByVal logo As Control, ByVal splashBackground As Color, ByVal splashTextColor As Color, ByVal splashFontName As String, ByVal splashLogoCentered As Boolean)
        InitializeComponent()

        ClientSize = New System.Drawing.Size(logo.Width + 16, logo.Height + 70)

        logo.Location = New Point(8, 8)
        Me.Controls.Add(logo)

        Dim translate As Evdavik.ILocalizeString = Central.Instance.Get(Sole.Translator)
        Cancel.Text = translate("Cancel")
        ProgressBar1.Style = ProgressBarStyle.Continuous

        Dim cnt As IMainLogoControl = CType(logo, IMainLogoControl)
        If cnt IsNot Nothing Then
            cnt.SetTheme(splashBackground, splashTextColor, splashFontName, splashLogoCentered)
        End If

    End Sub

    Public Sub SetProgress(ByVal percent As Double, ByVal label As String)
        ' percent is a fraction, so 0.42 becomes 42; a result outside the bar's Minimum..Maximum
        ' throws ArgumentOutOfRangeException.
        ProgressBar1.Value = CInt(percent * 100)
        LabelStep.Text = label
    End Sub
End Class
Public Class FormSplash
    Public Sub New(ByVal logocontrol As Control)
        InitializeComponent()

        ClientSize = logocontrol.Size
        Me.Controls.Add(logocontrol)
    End Sub

End Class
