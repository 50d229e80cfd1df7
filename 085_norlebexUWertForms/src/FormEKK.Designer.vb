<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormEKK
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.EKKTyp = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.EKK = New Evdavik.BaseCtrl.PercentBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Eigenkapitalkosten"
        '
        'EKKTyp
        '
        Me.EKKTyp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EKKTyp.FormattingEnabled = True
        Me.EKKTyp.Location = New System.Drawing.Point(136, 4)
        Me.EKKTyp.Name = "EKKTyp"
        Me.EKKTyp.Size = New System.Drawing.Size(142, 21)
        Me.EKKTyp.TabIndex = 1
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
        'EKK
        '
        Me.EKK.ErrorProvider = Nothing
        Me.EKK.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.EKK.Location = New System.Drawing.Point(284, 5)
        Me.EKK.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.EKK.MaxExclusive = False
        Me.EKK.MaxValue = 1.7976931348623157E+308R
        Me.EKK.MinExclusive = False
        Me.EKK.MinValue = -1.7976931348623157E+308R
        Me.EKK.Name = "EKK"
        Me.EKK.Size = New System.Drawing.Size(47, 20)
        Me.EKK.TabIndex = 6
        Me.EKK.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FormEKK
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.EKK)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.EKKTyp)
        Me.Controls.Add(Me.Label1)
        Me.Name = "FormEKK"
        Me.Size = New System.Drawing.Size(355, 28)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents EKKTyp As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents EKK As Evdavik.BaseCtrl.PercentBox

End Class
