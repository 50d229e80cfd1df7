<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BoxAutonom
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.ZEQ = New Evdavik.BaseCtrl.PercentBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.EKQReference = New Evdavik.BaseCtrl.PercentBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.EKKReference = New Evdavik.BaseCtrl.PercentBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.EKZielAutonom = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.Label54, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label45, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ZEQ, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label51, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.EKQReference, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label23, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.EKKReference, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label46, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label26, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.EKZielAutonom, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBox1, 0, 4)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(426, 109)
        Me.TableLayoutPanel1.TabIndex = 31
        '
        'Label54
        '
        Me.Label54.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label54, 3)
        Me.Label54.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label54.ForeColor = System.Drawing.Color.Maroon
        Me.Label54.Location = New System.Drawing.Point(3, 3)
        Me.Label54.Margin = New System.Windows.Forms.Padding(3)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(420, 14)
        Me.Label54.TabIndex = 204
        Me.Label54.Text = "autonome Finanzierung (Modigliani/Miller APV-Variante)"
        Me.Label54.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label45
        '
        Me.Label45.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label45.AutoSize = True
        Me.Label45.BackColor = System.Drawing.Color.Transparent
        Me.Label45.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label45.Location = New System.Drawing.Point(3, 24)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(200, 13)
        Me.Label45.TabIndex = 203
        Me.Label45.Text = "Eigenkapitalquote Referenzunternehmen"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ZEQ
        '
        Me.ZEQ.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ZEQ.ErrorProvider = Nothing
        Me.ZEQ.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ZEQ.Location = New System.Drawing.Point(343, 43)
        Me.ZEQ.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.ZEQ.MaxValue = 1.7976931348623157E+308R
        Me.ZEQ.MinValue = -1.7976931348623157E+308R
        Me.ZEQ.Name = "ZEQ"
        Me.ZEQ.Size = New System.Drawing.Size(47, 20)
        Me.ZEQ.TabIndex = 5
        Me.ZEQ.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label51
        '
        Me.Label51.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label51.AutoSize = True
        Me.Label51.BackColor = System.Drawing.Color.Transparent
        Me.Label51.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label51.Location = New System.Drawing.Point(396, 46)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(15, 13)
        Me.Label51.TabIndex = 198
        Me.Label51.Text = "%"
        Me.Label51.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'EKQReference
        '
        Me.EKQReference.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.EKQReference.ErrorProvider = Nothing
        Me.EKQReference.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.EKQReference.Location = New System.Drawing.Point(343, 65)
        Me.EKQReference.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.EKQReference.MaxValue = 1.7976931348623157E+308R
        Me.EKQReference.MinValue = -1.7976931348623157E+308R
        Me.EKQReference.Name = "EKQReference"
        Me.EKQReference.Size = New System.Drawing.Size(47, 20)
        Me.EKQReference.TabIndex = 4
        Me.EKQReference.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label23
        '
        Me.Label23.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label23.AutoSize = True
        Me.Label23.BackColor = System.Drawing.Color.Transparent
        Me.Label23.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label23.Location = New System.Drawing.Point(396, 68)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(15, 13)
        Me.Label23.TabIndex = 205
        Me.Label23.Text = "%"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(396, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(15, 13)
        Me.Label4.TabIndex = 193
        Me.Label4.Text = "%"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'EKKReference
        '
        Me.EKKReference.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.EKKReference.ErrorProvider = Nothing
        Me.EKKReference.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.EKKReference.Location = New System.Drawing.Point(343, 21)
        Me.EKKReference.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.EKKReference.MaxValue = 1.7976931348623157E+308R
        Me.EKKReference.MinValue = -1.7976931348623157E+308R
        Me.EKKReference.Name = "EKKReference"
        Me.EKKReference.Size = New System.Drawing.Size(47, 20)
        Me.EKKReference.TabIndex = 3
        Me.EKKReference.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label46
        '
        Me.Label46.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label46.AutoSize = True
        Me.Label46.BackColor = System.Drawing.Color.Transparent
        Me.Label46.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label46.Location = New System.Drawing.Point(3, 46)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(108, 13)
        Me.Label46.TabIndex = 197
        Me.Label46.Text = "Zieleigenkapitalquote"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label26
        '
        Me.Label26.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label26.AutoSize = True
        Me.Label26.BackColor = System.Drawing.Color.Transparent
        Me.Label26.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label26.Location = New System.Drawing.Point(3, 68)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(230, 13)
        Me.Label26.TabIndex = 73
        Me.Label26.Text = "Eigenkapitalkosten des Referenzunternehmens"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'EKZielAutonom
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.EKZielAutonom, 2)
        Me.EKZielAutonom.Location = New System.Drawing.Point(343, 86)
        Me.EKZielAutonom.Name = "EKZielAutonom"
        Me.EKZielAutonom.Size = New System.Drawing.Size(80, 17)
        Me.EKZielAutonom.TabIndex = 208
        Me.EKZielAutonom.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CheckBox1
        '
        Me.CheckBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(198, 89)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(139, 17)
        Me.CheckBox1.TabIndex = 32
        Me.CheckBox1.Text = "Im Zeitverlauf anpassen"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'BoxAutonom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "BoxAutonom"
        Me.Size = New System.Drawing.Size(429, 109)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents ZEQ As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents EKQReference As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents EKKReference As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents EKZielAutonom As System.Windows.Forms.Label

End Class
