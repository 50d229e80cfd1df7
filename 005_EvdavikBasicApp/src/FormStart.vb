''' <summary>
''' A license entry dialog: the user types a name, a company and a license key, and the button
''' pressed becomes the DialogResult the caller reads (OK, Cancel, or Retry for the configuration
''' choice). OK closes the dialog only after Setupoptions.SetID accepts the key; otherwise a
''' translated message is shown and the form stays open. OnCultureChanged reloads the captions from
''' the translator.
''' </summary>
Public Class FormStart : Implements ICultureChanged
    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.Text = NavBase.Program.AppName

        Basics.ResourceCulture.Handle(Me)
    End Sub
    ''' <summary>
    ''' Only the panel's first control counts as the logo; the setter clears the panel first, so the
    ''' new control becomes that first control.
    ''' </summary>
    Public Property Logo() As Control
        Get
            If panel1.Controls.Count = 0 Then
                Return Nothing
            Else
                Return Panel1.Controls(0)
            End If
        End Get
        Set(ByVal Value As Control)
            panel1.Controls.Clear()
            panel1.Controls.Add(Value)
        End Set
    End Property
    Private m_setup As Setupoptions
    Public ReadOnly Property setupoptions() As Setupoptions
        Get
            Return m_setup
        End Get
    End Property
    Public s As Something
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' A fresh instance is made on each click and stored before the key check, so setupoptions
        ' is non-null even after a rejected attempt; callers should rely on DialogResult OK.
        m_setup = New Setupoptions
        m_setup.UserName = User.Text
        m_setup.CompanyName = Company.Text
        If Not m_setup.SetID(Licence.Text, s) Then
            Message.Box(Central.Instance.Get(Sole.Translator)("MsgBox.LicenseProblem"))
            Exit Sub
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ConfigButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfigButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Retry
        Me.Close()
    End Sub
    Public Sub OnCultureChanged() Implements ICultureChanged.OnCultureChanged
        Dim translate As ILocalizeString = Central.Instance.Get(Sole.Translator)
        OKButton.Text = translate("OK")
        CancelButton.Text = translate("Cancel")
        ConfigButton.Text = translate("LicenseOther")
        LabelUser.Text = translate("LicenseUser")
        LabelLicense.Text = translate("LicenseLicense")
        LabelCompany.Text = translate("LicenseCompany")
    End Sub

End Class
