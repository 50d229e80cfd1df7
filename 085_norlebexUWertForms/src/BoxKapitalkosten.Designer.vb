<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BoxKapitalkosten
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
        Me.Kapitalkostensaetze = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RP1 = New Evdavik.BaseCtrl.PercentBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.RP2 = New Evdavik.BaseCtrl.PercentBox()
        Me.FK4 = New Evdavik.BaseCtrl.DoubleBox()
        Me.FK3 = New Evdavik.BaseCtrl.DoubleBox()
        Me.FK2 = New Evdavik.BaseCtrl.DoubleBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.FK1 = New Evdavik.BaseCtrl.DoubleBox()
        Me.RP3 = New Evdavik.BaseCtrl.PercentBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.RP4 = New Evdavik.BaseCtrl.PercentBox()
        Me.EK4 = New Evdavik.BaseCtrl.DoubleBox()
        Me.EK3 = New Evdavik.BaseCtrl.DoubleBox()
        Me.EK2 = New Evdavik.BaseCtrl.DoubleBox()
        Me.EK1 = New Evdavik.BaseCtrl.DoubleBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Kapitalkostensaetze.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Kapitalkostensaetze
        '
        Me.Kapitalkostensaetze.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Kapitalkostensaetze.BackColor = System.Drawing.Color.Transparent
        Me.Kapitalkostensaetze.Controls.Add(Me.TableLayoutPanel1)
        Me.Kapitalkostensaetze.Location = New System.Drawing.Point(3, 0)
        Me.Kapitalkostensaetze.Name = "Kapitalkostensaetze"
        Me.Kapitalkostensaetze.Size = New System.Drawing.Size(462, 154)
        Me.Kapitalkostensaetze.TabIndex = 27
        Me.Kapitalkostensaetze.TabStop = False
        Me.Kapitalkostensaetze.Text = "Kapitalkostensätze für Dcf-Ansatz"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.Label36, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label33, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label34, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label35, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.RP1, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label14, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.RP2, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.FK4, 4, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.FK3, 4, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.FK2, 4, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label28, 4, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.FK1, 4, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.RP3, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label12, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.RP4, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.EK4, 3, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.EK3, 3, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.EK2, 3, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.EK1, 3, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label32, 3, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(6, 16)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 8
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(450, 134)
        Me.TableLayoutPanel1.TabIndex = 28
        '
        'Label36
        '
        Me.Label36.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(3, 50)
        Me.Label36.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(98, 13)
        Me.Label36.TabIndex = 31
        Me.Label36.Text = "Risikoprämie (Beta)"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label33
        '
        Me.Label33.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(3, 72)
        Me.Label33.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(105, 13)
        Me.Label33.TabIndex = 37
        Me.Label33.Text = "Risikoprämie (Sigma)"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label34
        '
        Me.Label34.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(3, 94)
        Me.Label34.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(91, 13)
        Me.Label34.TabIndex = 35
        Me.Label34.Text = "Risikoprämie (PD)"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label35
        '
        Me.Label35.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(3, 116)
        Me.Label35.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(82, 13)
        Me.Label35.TabIndex = 33
        Me.Label35.Text = "Risikoprämie (1)"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(265, 113)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(18, 18)
        Me.Label1.TabIndex = 58
        Me.Label1.Text = "%"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RP1
        '
        Me.RP1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.RP1.ErrorProvider = Nothing
        Me.RP1.Location = New System.Drawing.Point(187, 47)
        Me.RP1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.RP1.MaxValue = System.Double.MaxValue
        Me.RP1.MinValue = System.Double.MinValue
        Me.RP1.Name = "RP1"
        Me.RP1.Size = New System.Drawing.Size(72, 20)
        Me.RP1.TabIndex = 32
        Me.RP1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(265, 91)
        Me.Label14.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(18, 18)
        Me.Label14.TabIndex = 57
        Me.Label14.Text = "%"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RP2
        '
        Me.RP2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.RP2.ErrorProvider = Nothing
        Me.RP2.Location = New System.Drawing.Point(187, 69)
        Me.RP2.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.RP2.MaxValue = System.Double.MaxValue
        Me.RP2.MinValue = System.Double.MinValue
        Me.RP2.Name = "RP2"
        Me.RP2.Size = New System.Drawing.Size(72, 20)
        Me.RP2.TabIndex = 38
        Me.RP2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FK4
        '
        Me.FK4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FK4.ErrorProvider = Nothing
        Me.FK4.Location = New System.Drawing.Point(389, 113)
        Me.FK4.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.FK4.MaxValue = System.Double.MaxValue
        Me.FK4.MinValue = System.Double.MinValue
        Me.FK4.Name = "FK4"
        Me.FK4.Size = New System.Drawing.Size(40, 20)
        Me.FK4.TabIndex = 46
        Me.FK4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FK3
        '
        Me.FK3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FK3.ErrorProvider = Nothing
        Me.FK3.Location = New System.Drawing.Point(389, 91)
        Me.FK3.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.FK3.MaxValue = System.Double.MaxValue
        Me.FK3.MinValue = System.Double.MinValue
        Me.FK3.Name = "FK3"
        Me.FK3.Size = New System.Drawing.Size(40, 20)
        Me.FK3.TabIndex = 43
        Me.FK3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FK2
        '
        Me.FK2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FK2.ErrorProvider = Nothing
        Me.FK2.Location = New System.Drawing.Point(389, 69)
        Me.FK2.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.FK2.MaxValue = System.Double.MaxValue
        Me.FK2.MinValue = System.Double.MinValue
        Me.FK2.Name = "FK2"
        Me.FK2.Size = New System.Drawing.Size(40, 20)
        Me.FK2.TabIndex = 40
        Me.FK2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(372, 0)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(75, 46)
        Me.Label28.TabIndex = 48
        Me.Label28.Text = "Faktorgewicht Fremdkapital- kosten"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(265, 69)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(18, 18)
        Me.Label2.TabIndex = 56
        Me.Label2.Text = "%"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FK1
        '
        Me.FK1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FK1.ErrorProvider = Nothing
        Me.FK1.Location = New System.Drawing.Point(389, 47)
        Me.FK1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.FK1.MaxValue = System.Double.MaxValue
        Me.FK1.MinValue = System.Double.MinValue
        Me.FK1.Name = "FK1"
        Me.FK1.Size = New System.Drawing.Size(40, 20)
        Me.FK1.TabIndex = 36
        Me.FK1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'RP3
        '
        Me.RP3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.RP3.ErrorProvider = Nothing
        Me.RP3.Location = New System.Drawing.Point(187, 91)
        Me.RP3.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.RP3.MaxValue = System.Double.MaxValue
        Me.RP3.MinValue = System.Double.MinValue
        Me.RP3.Name = "RP3"
        Me.RP3.Size = New System.Drawing.Size(72, 20)
        Me.RP3.TabIndex = 41
        Me.RP3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(265, 47)
        Me.Label12.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(18, 18)
        Me.Label12.TabIndex = 55
        Me.Label12.Text = "%"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RP4
        '
        Me.RP4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.RP4.ErrorProvider = Nothing
        Me.RP4.Location = New System.Drawing.Point(187, 113)
        Me.RP4.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.RP4.MaxValue = System.Double.MaxValue
        Me.RP4.MinValue = System.Double.MinValue
        Me.RP4.Name = "RP4"
        Me.RP4.Size = New System.Drawing.Size(72, 20)
        Me.RP4.TabIndex = 44
        Me.RP4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'EK4
        '
        Me.EK4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.EK4.ErrorProvider = Nothing
        Me.EK4.Location = New System.Drawing.Point(307, 113)
        Me.EK4.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.EK4.MaxValue = System.Double.MaxValue
        Me.EK4.MinValue = System.Double.MinValue
        Me.EK4.Name = "EK4"
        Me.EK4.Size = New System.Drawing.Size(40, 20)
        Me.EK4.TabIndex = 45
        Me.EK4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'EK3
        '
        Me.EK3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.EK3.ErrorProvider = Nothing
        Me.EK3.Location = New System.Drawing.Point(307, 91)
        Me.EK3.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.EK3.MaxValue = System.Double.MaxValue
        Me.EK3.MinValue = System.Double.MinValue
        Me.EK3.Name = "EK3"
        Me.EK3.Size = New System.Drawing.Size(40, 20)
        Me.EK3.TabIndex = 42
        Me.EK3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'EK2
        '
        Me.EK2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.EK2.ErrorProvider = Nothing
        Me.EK2.Location = New System.Drawing.Point(307, 69)
        Me.EK2.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.EK2.MaxValue = System.Double.MaxValue
        Me.EK2.MinValue = System.Double.MinValue
        Me.EK2.Name = "EK2"
        Me.EK2.Size = New System.Drawing.Size(40, 20)
        Me.EK2.TabIndex = 39
        Me.EK2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'EK1
        '
        Me.EK1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.EK1.ErrorProvider = Nothing
        Me.EK1.Location = New System.Drawing.Point(307, 47)
        Me.EK1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.EK1.MaxValue = System.Double.MaxValue
        Me.EK1.MinValue = System.Double.MinValue
        Me.EK1.Name = "EK1"
        Me.EK1.Size = New System.Drawing.Size(40, 20)
        Me.EK1.TabIndex = 34
        Me.EK1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(289, 0)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(77, 43)
        Me.Label32.TabIndex = 47
        Me.Label32.Text = "Faktorgewicht Eigenkapital- kosten"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BoxKapitalkosten
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Kapitalkostensaetze)
        Me.Name = "BoxKapitalkosten"
        Me.Size = New System.Drawing.Size(467, 157)
        Me.Kapitalkostensaetze.ResumeLayout(False)
        Me.Kapitalkostensaetze.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Kapitalkostensaetze As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents FK2 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents FK3 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents FK4 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents FK1 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents EK2 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents EK3 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents EK4 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents EK1 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents RP2 As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents RP3 As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents RP4 As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents RP1 As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel

End Class
