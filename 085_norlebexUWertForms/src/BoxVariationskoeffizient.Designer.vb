<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BoxVariationskoeffizient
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Inflation = New Evdavik.BaseCtrl.PercentBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.ReprPeriod = New System.Windows.Forms.ComboBox()
        Me.FirstRiskPeriod = New System.Windows.Forms.ComboBox()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.RadioDetailrechnung = New System.Windows.Forms.RadioButton()
        Me.RadioHochrechnung = New System.Windows.Forms.RadioButton()
        Me.lblUwertVarkoefFirstJahr = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.TableLayoutPanel2)
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(851, 368)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "VC.UwertVarkoeff"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.ColumnCount = 4
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.Label1, 3, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Inflation, 2, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label16, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label39, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.ReprPeriod, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.FirstRiskPeriod, 2, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.FlowLayoutPanel1, 1, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.RadioDetailrechnung, 0, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.RadioHochrechnung, 0, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.lblUwertVarkoefFirstJahr, 0, 4)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(6, 19)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 5
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(336, 128)
        Me.TableLayoutPanel2.TabIndex = 231
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(318, 28)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(15, 20)
        Me.Label1.TabIndex = 189
        Me.Label1.Text = "%"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Inflation
        '
        Me.Inflation.AllowNull = False
        Me.Inflation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Inflation.AutoErrorProvider = False
        Me.Inflation.ErrorProvider = Nothing
        Me.Inflation.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Inflation.Location = New System.Drawing.Point(212, 28)
        Me.Inflation.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Inflation.MaxExclusive = False
        Me.Inflation.MaxValue = 1.7976931348623157E+308R
        Me.Inflation.MinExclusive = False
        Me.Inflation.MinValue = -1.7976931348623157E+308R
        Me.Inflation.Name = "Inflation"
        Me.Inflation.Size = New System.Drawing.Size(100, 20)
        Me.Inflation.TabIndex = 5
        Me.Inflation.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label16
        '
        Me.Label16.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label16.AutoSize = True
        Me.TableLayoutPanel2.SetColumnSpan(Me.Label16, 2)
        Me.Label16.Location = New System.Drawing.Point(3, 1)
        Me.Label16.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(112, 25)
        Me.Label16.TabIndex = 192
        Me.Label16.Text = "VC.UwertVarkoeffJahr"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label39
        '
        Me.Label39.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label39.AutoSize = True
        Me.TableLayoutPanel2.SetColumnSpan(Me.Label39, 2)
        Me.Label39.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label39.Location = New System.Drawing.Point(3, 28)
        Me.Label39.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(129, 20)
        Me.Label39.TabIndex = 187
        Me.Label39.Text = "VC.UwertVarkoeffInflation"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ReprPeriod
        '
        Me.ReprPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ReprPeriod.FormattingEnabled = True
        Me.ReprPeriod.Location = New System.Drawing.Point(191, 3)
        Me.ReprPeriod.Name = "ReprPeriod"
        Me.ReprPeriod.Size = New System.Drawing.Size(121, 21)
        Me.ReprPeriod.TabIndex = 234
        '
        'FirstRiskPeriod
        '
        Me.FirstRiskPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FirstRiskPeriod.FormattingEnabled = True
        Me.FirstRiskPeriod.Location = New System.Drawing.Point(191, 52)
        Me.FirstRiskPeriod.Name = "FirstRiskPeriod"
        Me.FirstRiskPeriod.Size = New System.Drawing.Size(121, 21)
        Me.FirstRiskPeriod.TabIndex = 236
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.SetColumnSpan(Me.FlowLayoutPanel1, 3)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 125)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(0, 0)
        Me.FlowLayoutPanel1.TabIndex = 9
        '
        'RadioDetailrechnung
        '
        Me.RadioDetailrechnung.AutoSize = True
        Me.RadioDetailrechnung.Location = New System.Drawing.Point(3, 79)
        Me.RadioDetailrechnung.Name = "RadioDetailrechnung"
        Me.RadioDetailrechnung.Size = New System.Drawing.Size(182, 17)
        Me.RadioDetailrechnung.TabIndex = 1
        Me.RadioDetailrechnung.TabStop = True
        Me.RadioDetailrechnung.Text = "VC.UwertVarkoeffDetailrechnung"
        Me.RadioDetailrechnung.UseVisualStyleBackColor = True
        '
        'RadioHochrechnung
        '
        Me.RadioHochrechnung.AutoSize = True
        Me.RadioHochrechnung.Location = New System.Drawing.Point(3, 102)
        Me.RadioHochrechnung.Name = "RadioHochrechnung"
        Me.RadioHochrechnung.Size = New System.Drawing.Size(181, 17)
        Me.RadioHochrechnung.TabIndex = 0
        Me.RadioHochrechnung.TabStop = True
        Me.RadioHochrechnung.Text = "VC.UwertVarkoeffHochrechnung"
        Me.RadioHochrechnung.UseVisualStyleBackColor = True
        '
        'lblUwertVarkoefFirstJahr
        '
        Me.lblUwertVarkoefFirstJahr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblUwertVarkoefFirstJahr.AutoSize = True
        Me.TableLayoutPanel2.SetColumnSpan(Me.lblUwertVarkoefFirstJahr, 2)
        Me.lblUwertVarkoefFirstJahr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblUwertVarkoefFirstJahr.Location = New System.Drawing.Point(3, 50)
        Me.lblUwertVarkoefFirstJahr.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.lblUwertVarkoefFirstJahr.Name = "lblUwertVarkoefFirstJahr"
        Me.lblUwertVarkoefFirstJahr.Size = New System.Drawing.Size(155, 25)
        Me.lblUwertVarkoefFirstJahr.TabIndex = 237
        Me.lblUwertVarkoefFirstJahr.Text = "VC.UwertVarkoefFirstRiskJahr"
        Me.lblUwertVarkoefFirstJahr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BoxVariationskoeffizient
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "BoxVariationskoeffizient"
        Me.Size = New System.Drawing.Size(865, 374)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Inflation As Evdavik.BaseCtrl.PercentBox
    Private WithEvents Label16 As System.Windows.Forms.Label
    Private WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents ReprPeriod As System.Windows.Forms.ComboBox
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents RadioHochrechnung As System.Windows.Forms.RadioButton
    Friend WithEvents RadioDetailrechnung As System.Windows.Forms.RadioButton
    Friend WithEvents FirstRiskPeriod As System.Windows.Forms.ComboBox
    Private WithEvents lblUwertVarkoefFirstJahr As System.Windows.Forms.Label
End Class
