<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WachstumControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.BoxRho2 = New Evdavik.BaseCtrl.DoubleBox()
        Me.LRho2 = New System.Windows.Forms.Label()
        Me.BoxRho1 = New Evdavik.BaseCtrl.DoubleBox()
        Me.LRho1 = New System.Windows.Forms.Label()
        Me.BoxSigma = New Evdavik.BaseCtrl.PercentBox()
        Me.LSigma = New System.Windows.Forms.Label()
        Me.Boxrisikobehaftet = New System.Windows.Forms.CheckBox()
        Me.interpoliert1 = New System.Windows.Forms.RadioButton()
        Me.interpoliert2 = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Location = New System.Drawing.Point(358, 74)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(24, 23)
        Me.Label16.TabIndex = 79
        Me.Label16.Text = "%"
        '
        'BoxRho2
        '
        Me.BoxRho2.ErrorProvider = Nothing
        Me.BoxRho2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BoxRho2.Location = New System.Drawing.Point(254, 118)
        Me.BoxRho2.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.BoxRho2.MaxExclusive = False
        Me.BoxRho2.MinExclusive = False
        Me.BoxRho2.Name = "BoxRho2"
        Me.BoxRho2.Size = New System.Drawing.Size(98, 20)
        Me.BoxRho2.TabIndex = 9
        Me.BoxRho2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LRho2
        '
        Me.LRho2.BackColor = System.Drawing.Color.Transparent
        Me.LRho2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LRho2.Location = New System.Drawing.Point(40, 120)
        Me.LRho2.Name = "LRho2"
        Me.LRho2.Size = New System.Drawing.Size(202, 16)
        Me.LRho2.TabIndex = 78
        Me.LRho2.Text = "Mean Reversion"
        Me.LRho2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BoxRho1
        '
        Me.BoxRho1.ErrorProvider = Nothing
        Me.BoxRho1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BoxRho1.Location = New System.Drawing.Point(254, 96)
        Me.BoxRho1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.BoxRho1.MaxExclusive = False
        Me.BoxRho1.MinExclusive = False
        Me.BoxRho1.Name = "BoxRho1"
        Me.BoxRho1.Size = New System.Drawing.Size(98, 20)
        Me.BoxRho1.TabIndex = 8
        Me.BoxRho1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LRho1
        '
        Me.LRho1.BackColor = System.Drawing.Color.Transparent
        Me.LRho1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LRho1.Location = New System.Drawing.Point(40, 98)
        Me.LRho1.Name = "LRho1"
        Me.LRho1.Size = New System.Drawing.Size(202, 16)
        Me.LRho1.TabIndex = 76
        Me.LRho1.Text = "Autokorrelation der Wachstumsrate "
        Me.LRho1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BoxSigma
        '
        Me.BoxSigma.ErrorProvider = Nothing
        Me.BoxSigma.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BoxSigma.Location = New System.Drawing.Point(254, 74)
        Me.BoxSigma.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.BoxSigma.MaxExclusive = False
        Me.BoxSigma.MinExclusive = False
        Me.BoxSigma.Name = "BoxSigma"
        Me.BoxSigma.Size = New System.Drawing.Size(98, 20)
        Me.BoxSigma.TabIndex = 7
        Me.BoxSigma.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LSigma
        '
        Me.LSigma.BackColor = System.Drawing.Color.Transparent
        Me.LSigma.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LSigma.Location = New System.Drawing.Point(30, 78)
        Me.LSigma.Name = "LSigma"
        Me.LSigma.Size = New System.Drawing.Size(212, 16)
        Me.LSigma.TabIndex = 71
        Me.LSigma.Text = "Standardabweichung der Wachstumsrate"
        Me.LSigma.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Boxrisikobehaftet
        '
        Me.Boxrisikobehaftet.BackColor = System.Drawing.Color.Transparent
        Me.Boxrisikobehaftet.Location = New System.Drawing.Point(10, 50)
        Me.Boxrisikobehaftet.Name = "Boxrisikobehaftet"
        Me.Boxrisikobehaftet.Size = New System.Drawing.Size(104, 24)
        Me.Boxrisikobehaftet.TabIndex = 6
        Me.Boxrisikobehaftet.Text = "risikobehaftet"
        Me.Boxrisikobehaftet.UseVisualStyleBackColor = False
        '
        'interpoliert1
        '
        Me.interpoliert1.BackColor = System.Drawing.Color.Transparent
        Me.interpoliert1.Location = New System.Drawing.Point(8, 24)
        Me.interpoliert1.Name = "interpoliert1"
        Me.interpoliert1.Size = New System.Drawing.Size(72, 24)
        Me.interpoliert1.TabIndex = 0
        Me.interpoliert1.Text = "konstant"
        Me.interpoliert1.UseVisualStyleBackColor = False
        '
        'interpoliert2
        '
        Me.interpoliert2.BackColor = System.Drawing.Color.Transparent
        Me.interpoliert2.Location = New System.Drawing.Point(80, 20)
        Me.interpoliert2.Name = "interpoliert2"
        Me.interpoliert2.Size = New System.Drawing.Size(338, 32)
        Me.interpoliert2.TabIndex = 1
        Me.interpoliert2.Text = "kontinuierlich in Richtung Wachstumsrate Phase 2 sinkend"
        Me.interpoliert2.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.BoxRho2)
        Me.GroupBox1.Controls.Add(Me.LRho2)
        Me.GroupBox1.Controls.Add(Me.BoxRho1)
        Me.GroupBox1.Controls.Add(Me.LRho1)
        Me.GroupBox1.Controls.Add(Me.BoxSigma)
        Me.GroupBox1.Controls.Add(Me.LSigma)
        Me.GroupBox1.Controls.Add(Me.Boxrisikobehaftet)
        Me.GroupBox1.Controls.Add(Me.interpoliert1)
        Me.GroupBox1.Controls.Add(Me.interpoliert2)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(408, 146)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Verhalten der Wachstumsrate von Umsatz und Material in Phase 1"
        '
        'WachstumControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "WachstumControl"
        Me.Size = New System.Drawing.Size(413, 151)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents BoxRho2 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents LRho2 As System.Windows.Forms.Label
    Friend WithEvents BoxRho1 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents LRho1 As System.Windows.Forms.Label
    Friend WithEvents BoxSigma As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents LSigma As System.Windows.Forms.Label
    Friend WithEvents Boxrisikobehaftet As System.Windows.Forms.CheckBox
    Friend WithEvents interpoliert1 As System.Windows.Forms.RadioButton
    Friend WithEvents interpoliert2 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox

End Class
