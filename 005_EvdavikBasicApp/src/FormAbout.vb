' About dialog that shows a given logo control, sizes itself to that control, applies the splash
' colours and font to it and localizes its two buttons. The close button closes the form. The
' Impressum button only raises ImpressumClick with the form, so subscribers decide what to do.
Imports Evdavik.BaseCtrl

Public Class FormAbout
	Inherits Form

	Public Delegate Sub ImpressumClickHandlder(ByVal sender As System.Windows.Forms.Form)
	Public Event ImpressumClick As ImpressumClickHandlder

	Public Sub New(logocontrol As Control, splashBackground As Color, splashTextColor As Color, splashFontName As String, splashLogoCentered As Boolean)
		MyBase.New()

		'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
		InitializeComponent()
		' The client area takes the logo's size, so the logo fills the form.
		ClientSize = logocontrol.Size
		Controls.Add(logocontrol)
		With Central.Instance.Get(Of ILocalizeString)(Sole.Translator)
			OKButton.Text = .Item("About.Close")
			Impressum.Text = .Item("About.Impressum")
		End With
		' DirectCast throws if the control does not implement IMainLogoControl, and by then it has
		' already been added to Controls.
		_logoControl = DirectCast(logocontrol, IMainLogoControl)
		_logoControl.SetTheme(splashBackground, splashTextColor, splashFontName, splashLogoCentered)
	End Sub
	Dim _logoControl As IMainLogoControl

	Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
		Close()
	End Sub

	Private Sub Impressum_Click(sender As Object, e As EventArgs) Handles Impressum.Click
		RaiseEvent ImpressumClick(Me)
    End Sub

    Protected Sub OnBeforeLabelEdit(e As NodeLabelEditEventArgs)
    End Sub

    Protected HasHandler As Boolean = False

    Private Sub FormAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub
End Class
