<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormFKK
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FKKTyp = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.FKK = New Evdavik.BaseCtrl.PercentBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Fremdkapitalkosten"
        '
        'FKKTyp
        '
        Me.FKKTyp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FKKTyp.FormattingEnabled = True
        Me.FKKTyp.Location = New System.Drawing.Point(136, 4)
        Me.FKKTyp.Name = "FKKTyp"
        Me.FKKTyp.Size = New System.Drawing.Size(142, 21)
        Me.FKKTyp.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(337, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(15, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "%"
        '
        'FKK
        '
        Me.FKK.ErrorProvider = Nothing
        Me.FKK.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.FKK.Location = New System.Drawing.Point(284, 5)
        Me.FKK.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.FKK.MaxExclusive = False
        Me.FKK.MaxValue = 1.7976931348623157E+308R
        Me.FKK.MinExclusive = False
        Me.FKK.MinValue = -1.7976931348623157E+308R
        Me.FKK.Name = "FKK"
        Me.FKK.Size = New System.Drawing.Size(47, 20)
        Me.FKK.TabIndex = 6
        Me.FKK.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FormFKK
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.FKK)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.FKKTyp)
        Me.Controls.Add(Me.Label1)
        Me.Name = "FormFKK"
        Me.Size = New System.Drawing.Size(355, 28)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FKKTyp As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents FKK As Evdavik.BaseCtrl.PercentBox

End Class
