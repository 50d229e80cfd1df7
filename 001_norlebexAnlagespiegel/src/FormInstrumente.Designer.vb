Partial Class FormInstrumente
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Box As Evdavik.BaseCtrl.GenericJABox
    Friend WithEvents ButtonNew As Evdavik.BaseCtrl.FlatButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Box = New Evdavik.BaseCtrl.GenericJABox
        Me.ButtonNew = New Evdavik.BaseCtrl.FlatButton
        Me.EP1 = New System.Windows.Forms.ErrorProvider
        Me.SuspendLayout()
        '
        'Box
        '
        Me.Box.BackColor = System.Drawing.Color.Transparent
        Me.Box.HiddenLines = Nothing
        Me.Box.Location = New System.Drawing.Point(5, 22)
        Me.Box.Name = "Box"
        Me.Box.Size = New System.Drawing.Size(776, 148)
        Me.Box.TabIndex = 1
        Me.Box.TabStop = False
        '
        'ButtonNew
        '
        Me.ButtonNew.BackColor = System.Drawing.Color.White
        Me.ButtonNew.data = Nothing
        Me.ButtonNew.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ButtonNew.ForeColor = System.Drawing.Color.Black
        Me.ButtonNew.Location = New System.Drawing.Point(6, 0)
        Me.ButtonNew.Name = "ButtonNew"
        Me.ButtonNew.Size = New System.Drawing.Size(122, 22)
        Me.ButtonNew.TabIndex = 2
        Me.ButtonNew.Text = "Leasing anlegen"
        '
        'FormInstrumente
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.ButtonNew, Me.Box})
        Me.Name = "FormInstrumente"
        Me.Size = New System.Drawing.Size(786, 170)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents EP1 As System.Windows.Forms.ErrorProvider

End Class
