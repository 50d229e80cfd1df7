<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BoxRisikoRendite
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
        Me.RRProfil = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cur63 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Boersenwert = New Evdavik.BaseCtrl.DoubleBox()
        Me.YAchse = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.XAchse = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.RRProfil.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'RRProfil
        '
        Me.RRProfil.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RRProfil.BackColor = System.Drawing.Color.Transparent
        Me.RRProfil.Controls.Add(Me.TableLayoutPanel1)
        Me.RRProfil.Location = New System.Drawing.Point(0, 0)
        Me.RRProfil.Name = "RRProfil"
        Me.RRProfil.Size = New System.Drawing.Size(218, 89)
        Me.RRProfil.TabIndex = 9
        Me.RRProfil.TabStop = False
        Me.RRProfil.Text = "Risiko-Rendite-Profil"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.cur63, 3, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label18, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Boersenwert, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.YAchse, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label21, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.XAchse, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label20, 0, 2)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 18)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(212, 68)
        Me.TableLayoutPanel1.TabIndex = 10
        '
        'cur63
        '
        Me.cur63.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cur63.AutoSize = True
        Me.cur63.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cur63.Location = New System.Drawing.Point(196, 50)
        Me.cur63.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.cur63.Name = "cur63"
        Me.cur63.Size = New System.Drawing.Size(13, 13)
        Me.cur63.TabIndex = 177
        Me.cur63.Text = "€"
        Me.cur63.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label18
        '
        Me.Label18.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(3, 5)
        Me.Label18.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(47, 13)
        Me.Label18.TabIndex = 87
        Me.Label18.Text = "X-Achse"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Boersenwert
        '
        Me.Boersenwert.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Boersenwert.ErrorProvider = Nothing
        Me.Boersenwert.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Boersenwert.Location = New System.Drawing.Point(69, 47)
        Me.Boersenwert.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Boersenwert.MaxExclusive = False
        Me.Boersenwert.MaxValue = 1.7976931348623157E+308R
        Me.Boersenwert.MinExclusive = False
        Me.Boersenwert.MinValue = -1.7976931348623157E+308R
        Me.Boersenwert.Name = "Boersenwert"
        Me.Boersenwert.Size = New System.Drawing.Size(98, 20)
        Me.Boersenwert.TabIndex = 83
        Me.Boersenwert.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'YAchse
        '
        Me.YAchse.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.YAchse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.YAchse.Items.AddRange(New Object() {"ROCE (95%)", "implizente Rendite"})
        Me.YAchse.Location = New System.Drawing.Point(69, 24)
        Me.YAchse.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.YAchse.Name = "YAchse"
        Me.YAchse.Size = New System.Drawing.Size(121, 21)
        Me.YAchse.TabIndex = 86
        '
        'Label21
        '
        Me.Label21.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(3, 28)
        Me.Label21.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(47, 13)
        Me.Label21.TabIndex = 88
        Me.Label21.Text = "Y-Achse"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'XAchse
        '
        Me.XAchse.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.XAchse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.XAchse.Items.AddRange(New Object() {"WACC", "PD", "Sigma-EBIT"})
        Me.XAchse.Location = New System.Drawing.Point(69, 1)
        Me.XAchse.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.XAchse.Name = "XAchse"
        Me.XAchse.Size = New System.Drawing.Size(121, 21)
        Me.XAchse.TabIndex = 85
        '
        'Label20
        '
        Me.Label20.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label20.AutoSize = True
        Me.Label20.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label20.Location = New System.Drawing.Point(3, 50)
        Me.Label20.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(60, 13)
        Me.Label20.TabIndex = 84
        Me.Label20.Text = "Börsenwert"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BoxRisikoRendite
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.RRProfil)
        Me.Name = "BoxRisikoRendite"
        Me.Size = New System.Drawing.Size(220, 90)
        Me.RRProfil.ResumeLayout(False)
        Me.RRProfil.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RRProfil As System.Windows.Forms.GroupBox
    Friend WithEvents cur63 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents YAchse As System.Windows.Forms.ComboBox
    Friend WithEvents XAchse As System.Windows.Forms.ComboBox
    Friend WithEvents Boersenwert As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel

End Class
