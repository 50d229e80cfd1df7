Partial Class ToolPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents LargeIcons As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ToolbarTextAlign As System.Windows.Forms.ComboBox
    Friend WithEvents ShowToolbar As System.Windows.Forms.CheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LargeIcons = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ToolbarTextAlign = New System.Windows.Forms.ComboBox
        Me.ShowToolbar = New System.Windows.Forms.CheckBox
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LargeIcons
        '
        Me.LargeIcons.Location = New System.Drawing.Point(32, 56)
        Me.LargeIcons.Name = "LargeIcons"
        Me.LargeIcons.Size = New System.Drawing.Size(176, 24)
        Me.LargeIcons.TabIndex = 5
        Me.LargeIcons.Text = "Große Symbole verwenden"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.ToolbarTextAlign})
        Me.GroupBox1.Location = New System.Drawing.Point(16, 80)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(256, 80)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Beschriftung"
        '
        'ToolbarTextAlign
        '
        Me.ToolbarTextAlign.ItemHeight = 13
        Me.ToolbarTextAlign.Location = New System.Drawing.Point(16, 32)
        Me.ToolbarTextAlign.Name = "ToolbarTextAlign"
        Me.ToolbarTextAlign.Size = New System.Drawing.Size(224, 21)
        Me.ToolbarTextAlign.TabIndex = 0
        '
        'ShowToolbar
        '
        Me.ShowToolbar.Location = New System.Drawing.Point(32, 24)
        Me.ShowToolbar.Name = "ShowToolbar"
        Me.ShowToolbar.Size = New System.Drawing.Size(192, 24)
        Me.ShowToolbar.TabIndex = 3
        Me.ShowToolbar.Text = "Werkzeugleiste anzeigen"
        '
        'ToolPage
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LargeIcons, Me.GroupBox1, Me.ShowToolbar})
        Me.Name = "ToolPage"
        Me.Size = New System.Drawing.Size(312, 200)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
