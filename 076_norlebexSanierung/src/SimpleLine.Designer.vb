<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SimpleLine
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents CurrencyControl As System.Windows.Forms.Label
    Public WithEvents LabelControl As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CurrencyControl = New System.Windows.Forms.Label()
        Me.LabelControl = New System.Windows.Forms.Label()
        Me.InputControl = New System.Windows.Forms.Label()
        Me.Erwartungswert = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CurrencyControl
        '
        Me.CurrencyControl.BackColor = System.Drawing.Color.Transparent
        Me.CurrencyControl.Location = New System.Drawing.Point(376, 0)
        Me.CurrencyControl.Name = "CurrencyControl"
        Me.CurrencyControl.Size = New System.Drawing.Size(28, 20)
        Me.CurrencyControl.TabIndex = 38
        Me.CurrencyControl.Text = "€"
        Me.CurrencyControl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelControl
        '
        Me.LabelControl.BackColor = System.Drawing.Color.Transparent
        Me.LabelControl.Location = New System.Drawing.Point(0, 0)
        Me.LabelControl.Name = "LabelControl"
        Me.LabelControl.Size = New System.Drawing.Size(276, 20)
        Me.LabelControl.TabIndex = 36
        Me.LabelControl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'InputControl
        '
        Me.InputControl.Location = New System.Drawing.Point(270, 2)
        Me.InputControl.Name = "InputControl"
        Me.InputControl.Size = New System.Drawing.Size(100, 23)
        Me.InputControl.TabIndex = 39
        Me.InputControl.Text = "0"
        Me.InputControl.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Erwartungswert
        '
        Me.Erwartungswert.Location = New System.Drawing.Point(170, 0)
        Me.Erwartungswert.Name = "Erwartungswert"
        Me.Erwartungswert.Size = New System.Drawing.Size(60, 20)
        Me.Erwartungswert.TabIndex = 46
        Me.Erwartungswert.Text = "0"
        Me.Erwartungswert.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'SimpleLine
        '
        Me.Controls.Add(Me.Erwartungswert)
        Me.Controls.Add(Me.InputControl)
        Me.Controls.Add(Me.CurrencyControl)
        Me.Controls.Add(Me.LabelControl)
        Me.Name = "SimpleLine"
        Me.Size = New System.Drawing.Size(400, 20)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InputControl As System.Windows.Forms.Label
    Friend WithEvents Erwartungswert As Label
End Class
