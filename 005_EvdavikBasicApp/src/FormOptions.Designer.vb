Partial Class FormOptions
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang der Basisklasse, um Komponenten zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Public WithEvents OK As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Public WithEvents Apply As System.Windows.Forms.Button
    Friend WithEvents Help As System.Windows.Forms.Button
    Public WithEvents TabControl1 As System.Windows.Forms.TabControl
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.OK = New System.Windows.Forms.Button()
		Me.Cancel = New System.Windows.Forms.Button()
		Me.Apply = New System.Windows.Forms.Button()
		Me.Help = New System.Windows.Forms.Button()
		Me.TabControl1 = New System.Windows.Forms.TabControl()
		Me.SuspendLayout()
		'
		'OK
		'
		Me.OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.OK.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.OK.Location = New System.Drawing.Point(618, 632)
		Me.OK.Name = "OK"
		Me.OK.Size = New System.Drawing.Size(75, 23)
		Me.OK.TabIndex = 1
		Me.OK.Text = "OK"
		'
		'Cancel
		'
		Me.Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Cancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Cancel.Location = New System.Drawing.Point(706, 632)
		Me.Cancel.Name = "Cancel"
		Me.Cancel.Size = New System.Drawing.Size(75, 23)
		Me.Cancel.TabIndex = 2
		Me.Cancel.Text = "Abbrechen"
		'
		'Apply
		'
		Me.Apply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Apply.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Apply.Location = New System.Drawing.Point(794, 632)
		Me.Apply.Name = "Apply"
		Me.Apply.Size = New System.Drawing.Size(80, 23)
		Me.Apply.TabIndex = 3
		Me.Apply.Text = "Übernehmen"
		'
		'Help
		'
		Me.Help.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.Help.ImeMode = System.Windows.Forms.ImeMode.NoControl
		Me.Help.Location = New System.Drawing.Point(8, 632)
		Me.Help.Name = "Help"
		Me.Help.Size = New System.Drawing.Size(75, 23)
		Me.Help.TabIndex = 4
		Me.Help.Text = "Hilfe"
		'
		'TabControl1
		'
		Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.TabControl1.ItemSize = New System.Drawing.Size(85, 18)
		Me.TabControl1.Location = New System.Drawing.Point(0, 0)
		Me.TabControl1.Multiline = True
		Me.TabControl1.Name = "TabControl1"
		Me.TabControl1.SelectedIndex = 0
		Me.TabControl1.Size = New System.Drawing.Size(874, 622)
		Me.TabControl1.TabIndex = 0
		'
		'FormOptions
		'
		Me.AcceptButton = Me.OK
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me.Cancel
		Me.ClientSize = New System.Drawing.Size(884, 661)
		Me.ControlBox = False
		Me.Controls.Add(Me.Help)
		Me.Controls.Add(Me.Apply)
		Me.Controls.Add(Me.Cancel)
		Me.Controls.Add(Me.OK)
		Me.Controls.Add(Me.TabControl1)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FormOptions"
		Me.ShowInTaskbar = False
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
		Me.Text = "Einstellungen"
		Me.ResumeLayout(False)

	End Sub

End Class
