Partial Class FormKredite
    Inherits Evdavik.BaseCtrl.BaseControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

	Friend WithEvents MenuTilgungFix As System.Windows.Forms.MenuItem
	Friend WithEvents MenuEndzahlungFix As System.Windows.Forms.MenuItem
    Friend WithEvents ButtonNew As Evdavik.BaseCtrl.FlatButton
    Friend WithEvents ButtonNewLeasing As Evdavik.BaseCtrl.FlatButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuTilgungFix = New System.Windows.Forms.MenuItem
        Me.MenuEndzahlungFix = New System.Windows.Forms.MenuItem
        Me.ButtonNew = New Evdavik.BaseCtrl.FlatButton
        Me.ButtonNewLeasing = New Evdavik.BaseCtrl.FlatButton
        Me.SuspendLayout()
        '
        'MenuTilgungFix
        '
        Me.MenuTilgungFix.Index = -1
        Me.MenuTilgungFix.Text = "Tilgungskredit"
        '
        'MenuEndzahlungFix
        '
        Me.MenuEndzahlungFix.Index = -1
        Me.MenuEndzahlungFix.Text = "Endzahlung"
        '
        'ButtonNew
        '
        Me.ButtonNew.BackColor = System.Drawing.Color.White
        Me.ButtonNew.data = Nothing
        Me.ButtonNew.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ButtonNew.ForeColor = System.Drawing.Color.Black
        Me.ButtonNew.Location = New System.Drawing.Point(16, 6)
        Me.ButtonNew.Name = "ButtonNew"
        Me.ButtonNew.Size = New System.Drawing.Size(94, 23)
        Me.ButtonNew.TabIndex = 2
        Me.ButtonNew.Text = "Neue Anlage"
        '
        'ButtonNewLeasing
        '
        Me.ButtonNewLeasing.BackColor = System.Drawing.Color.White
        Me.ButtonNewLeasing.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ButtonNewLeasing.Location = New System.Drawing.Point(118, 6)
        Me.ButtonNewLeasing.Name = "ButtonNewLeasing"
        Me.ButtonNewLeasing.Size = New System.Drawing.Size(94, 23)
        Me.ButtonNewLeasing.TabIndex = 3
        Me.ButtonNewLeasing.Text = "Neues Leasing"
        '
        'FormKredite
        '
        Me.AutoScroll = True
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.ButtonNew, Me.ButtonNewLeasing})
        Me.Name = "FormKredite"
        Me.Size = New System.Drawing.Size(502, 168)
        Me.ResumeLayout(False)

    End Sub
End Class
