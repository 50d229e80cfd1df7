Partial Class FormSaniParameter
    Inherits Evdavik.BaseCtrl.BaseControl

    ' UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents AnteilAmUnternehmen As System.Windows.Forms.TextBox
    Friend WithEvents EKZInvestor As System.Windows.Forms.TextBox
    Friend WithEvents Sonstiges As System.Windows.Forms.TextBox
    Friend WithEvents Beratung As System.Windows.Forms.TextBox
    Friend WithEvents cur3 As System.Windows.Forms.Label
    Friend WithEvents cur2 As System.Windows.Forms.Label
    Friend WithEvents cur1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Zinszuschlag As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents IndikatorExpectedLoss As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Steuersatz As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents ZuflussGesellschafter As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents DoubleBox1 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents DoubleBox3 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents DoubleBox5 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents DoubleBox10 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents cur5 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cur3 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.EKZInvestor = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.ZuflussGesellschafter = New System.Windows.Forms.TextBox()
        Me.cur5 = New System.Windows.Forms.Label()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Label14 = New System.Windows.Forms.Label()
        Me.AnteilAmUnternehmen = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.cur2 = New System.Windows.Forms.Label()
        Me.Sonstiges = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cur1 = New System.Windows.Forms.Label()
        Me.Beratung = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        Me.IndikatorExpectedLoss = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Zinszuschlag = New Evdavik.BaseCtrl.DoubleBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Steuersatz = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.DoubleBox1 = New Evdavik.BaseCtrl.DoubleBox()
        Me.DoubleBox3 = New Evdavik.BaseCtrl.DoubleBox()
        Me.DoubleBox5 = New Evdavik.BaseCtrl.DoubleBox()
        Me.DoubleBox10 = New Evdavik.BaseCtrl.DoubleBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.GroupBox2.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.cur3)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.EKZInvestor)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.ZuflussGesellschafter)
        Me.GroupBox2.Controls.Add(Me.cur5)
        Me.GroupBox2.Location = New System.Drawing.Point(4, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(340, 63)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Investor"
        '
        'cur3
        '
        Me.cur3.Location = New System.Drawing.Point(288, 18)
        Me.cur3.Name = "cur3"
        Me.cur3.Size = New System.Drawing.Size(48, 16)
        Me.cur3.TabIndex = 17
        Me.cur3.Text = "€"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(10, 18)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(182, 18)
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "Eigenkapitalzufuhr Investor"
        '
        'EKZInvestor
        '
        Me.EKZInvestor.Location = New System.Drawing.Point(202, 14)
        Me.EKZInvestor.Name = "EKZInvestor"
        Me.EKZInvestor.Size = New System.Drawing.Size(86, 20)
        Me.EKZInvestor.TabIndex = 15
        Me.EKZInvestor.Text = "TextBox5"
        Me.EKZInvestor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(10, 38)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(182, 24)
        Me.Label15.TabIndex = 19
        Me.Label15.Text = "Davon Zufluss an die Gesellschafter"
        '
        'ZuflussGesellschafter
        '
        Me.ZuflussGesellschafter.Location = New System.Drawing.Point(202, 36)
        Me.ZuflussGesellschafter.Name = "ZuflussGesellschafter"
        Me.ZuflussGesellschafter.Size = New System.Drawing.Size(86, 20)
        Me.ZuflussGesellschafter.TabIndex = 21
        Me.ZuflussGesellschafter.Text = "TextBox7"
        Me.ZuflussGesellschafter.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cur5
        '
        Me.cur5.Location = New System.Drawing.Point(288, 39)
        Me.cur5.Name = "cur5"
        Me.cur5.Size = New System.Drawing.Size(48, 16)
        Me.cur5.TabIndex = 27
        Me.cur5.Text = "€"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(288, 88)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(28, 16)
        Me.Label14.TabIndex = 22
        Me.Label14.Text = "%"
        '
        'AnteilAmUnternehmen
        '
        Me.AnteilAmUnternehmen.Location = New System.Drawing.Point(202, 84)
        Me.AnteilAmUnternehmen.Name = "AnteilAmUnternehmen"
        Me.AnteilAmUnternehmen.Size = New System.Drawing.Size(86, 20)
        Me.AnteilAmUnternehmen.TabIndex = 20
        Me.AnteilAmUnternehmen.Text = "TextBox8"
        Me.AnteilAmUnternehmen.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(10, 86)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(182, 18)
        Me.Label16.TabIndex = 18
        Me.Label16.Text = "Anteil am Unternehmen"
        '
        'cur2
        '
        Me.cur2.Location = New System.Drawing.Point(288, 64)
        Me.cur2.Name = "cur2"
        Me.cur2.Size = New System.Drawing.Size(48, 16)
        Me.cur2.TabIndex = 16
        Me.cur2.Text = "€"
        '
        'Sonstiges
        '
        Me.Sonstiges.Location = New System.Drawing.Point(202, 62)
        Me.Sonstiges.Name = "Sonstiges"
        Me.Sonstiges.Size = New System.Drawing.Size(86, 20)
        Me.Sonstiges.TabIndex = 14
        Me.Sonstiges.Text = "TextBox6"
        Me.Sonstiges.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(10, 64)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(182, 18)
        Me.Label12.TabIndex = 12
        Me.Label12.Text = "Sanierungsaufwand (Sonstiges)"
        '
        'cur1
        '
        Me.cur1.Location = New System.Drawing.Point(288, 42)
        Me.cur1.Name = "cur1"
        Me.cur1.Size = New System.Drawing.Size(40, 16)
        Me.cur1.TabIndex = 11
        Me.cur1.Text = "€"
        '
        'Beratung
        '
        Me.Beratung.Location = New System.Drawing.Point(202, 40)
        Me.Beratung.Name = "Beratung"
        Me.Beratung.Size = New System.Drawing.Size(86, 20)
        Me.Beratung.TabIndex = 9
        Me.Beratung.Text = "TextBox3"
        Me.Beratung.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(10, 42)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(182, 18)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "Sanierungsaufwand (Beratung)"
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.RadioButton2)
        Me.GroupBox3.Controls.Add(Me.RadioButton1)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.DateTimePicker1)
        Me.GroupBox3.Controls.Add(Me.IndikatorExpectedLoss)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.Zinszuschlag)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Location = New System.Drawing.Point(4, 185)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(340, 165)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Kreditbewertung"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 98)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(243, 13)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Ausfallwahrscheinlichkeit nach Sanierungsperiode"
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(39, 137)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(117, 17)
        Me.RadioButton2.TabIndex = 14
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "gemäß Finanzrating"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(39, 116)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(103, 17)
        Me.RadioButton1.TabIndex = 13
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "wie in Simulation"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(10, 67)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(168, 18)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Übergabezeitpunkt"
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.CustomFormat = "d.MMM.yyyy"
        Me.DateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePicker1.Location = New System.Drawing.Point(202, 67)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(126, 20)
        Me.DateTimePicker1.TabIndex = 11
        '
        'IndikatorExpectedLoss
        '
        Me.IndikatorExpectedLoss.Location = New System.Drawing.Point(10, 43)
        Me.IndikatorExpectedLoss.Name = "IndikatorExpectedLoss"
        Me.IndikatorExpectedLoss.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.IndikatorExpectedLoss.Size = New System.Drawing.Size(206, 18)
        Me.IndikatorExpectedLoss.TabIndex = 10
        Me.IndikatorExpectedLoss.Text = "Indikator Expected Loss"
        Me.IndikatorExpectedLoss.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(288, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(28, 16)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "%"
        '
        'Zinszuschlag
        '
        Me.Zinszuschlag.Location = New System.Drawing.Point(202, 19)
        Me.Zinszuschlag.Name = "Zinszuschlag"
        Me.Zinszuschlag.Size = New System.Drawing.Size(86, 20)
        Me.Zinszuschlag.TabIndex = 3
        Me.Zinszuschlag.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(10, 19)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(168, 18)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "Zinszuschlag"
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox4.Controls.Add(Me.Label25)
        Me.GroupBox4.Controls.Add(Me.Steuersatz)
        Me.GroupBox4.Controls.Add(Me.Label26)
        Me.GroupBox4.Controls.Add(Me.Sonstiges)
        Me.GroupBox4.Controls.Add(Me.Beratung)
        Me.GroupBox4.Controls.Add(Me.cur1)
        Me.GroupBox4.Controls.Add(Me.cur2)
        Me.GroupBox4.Controls.Add(Me.Label7)
        Me.GroupBox4.Controls.Add(Me.Label12)
        Me.GroupBox4.Controls.Add(Me.Label14)
        Me.GroupBox4.Controls.Add(Me.Label16)
        Me.GroupBox4.Controls.Add(Me.AnteilAmUnternehmen)
        Me.GroupBox4.Location = New System.Drawing.Point(4, 355)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(340, 112)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Weitere Einstellungen"
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(288, 22)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(28, 16)
        Me.Label25.TabIndex = 7
        Me.Label25.Text = "%"
        '
        'Steuersatz
        '
        Me.Steuersatz.Location = New System.Drawing.Point(202, 18)
        Me.Steuersatz.Name = "Steuersatz"
        Me.Steuersatz.Size = New System.Drawing.Size(86, 20)
        Me.Steuersatz.TabIndex = 6
        Me.Steuersatz.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(10, 20)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(178, 18)
        Me.Label26.TabIndex = 5
        Me.Label26.Text = "Steuersatz für Sanierungserträge"
        '
        'GroupBox1
        '
        Me.GroupBox1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.TableLayoutPanel1)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 69)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(340, 110)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Zinsstruktur"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.DoubleBox1, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DoubleBox3, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.DoubleBox5, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.DoubleBox10, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label9, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label13, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label17, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label18, 2, 3)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(331, 88)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(178, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(20, 22)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "1Y"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(178, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(20, 22)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "3Y"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(178, 44)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(20, 22)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "5Y"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(172, 66)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(26, 22)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "10Y"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DoubleBox1
        '
        Me.DoubleBox1.EmptyStringValue = Double.NaN
        Me.DoubleBox1.ErrorProvider = Nothing
        Me.DoubleBox1.Format = Nothing
        Me.DoubleBox1.Location = New System.Drawing.Point(204, 1)
        Me.DoubleBox1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.DoubleBox1.MaxExclusive = False
        Me.DoubleBox1.MaxValue = Double.MaxValue
        Me.DoubleBox1.MinExclusive = False
        Me.DoubleBox1.MinValue = Double.MinValue
        Me.DoubleBox1.Name = "DoubleBox1"
        Me.DoubleBox1.Size = New System.Drawing.Size(74, 20)
        Me.DoubleBox1.TabIndex = 4
        Me.DoubleBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'DoubleBox3
        '
        Me.DoubleBox3.EmptyStringValue = Double.NaN
        Me.DoubleBox3.ErrorProvider = Nothing
        Me.DoubleBox3.Format = Nothing
        Me.DoubleBox3.Location = New System.Drawing.Point(204, 23)
        Me.DoubleBox3.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.DoubleBox3.MaxExclusive = False
        Me.DoubleBox3.MaxValue = Double.MaxValue
        Me.DoubleBox3.MinExclusive = False
        Me.DoubleBox3.MinValue = Double.MinValue
        Me.DoubleBox3.Name = "DoubleBox3"
        Me.DoubleBox3.Size = New System.Drawing.Size(74, 20)
        Me.DoubleBox3.TabIndex = 5
        Me.DoubleBox3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'DoubleBox5
        '
        Me.DoubleBox5.EmptyStringValue = Double.NaN
        Me.DoubleBox5.ErrorProvider = Nothing
        Me.DoubleBox5.Format = Nothing
        Me.DoubleBox5.Location = New System.Drawing.Point(204, 45)
        Me.DoubleBox5.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.DoubleBox5.MaxExclusive = False
        Me.DoubleBox5.MaxValue = Double.MaxValue
        Me.DoubleBox5.MinExclusive = False
        Me.DoubleBox5.MinValue = Double.MinValue
        Me.DoubleBox5.Name = "DoubleBox5"
        Me.DoubleBox5.Size = New System.Drawing.Size(74, 20)
        Me.DoubleBox5.TabIndex = 6
        Me.DoubleBox5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'DoubleBox10
        '
        Me.DoubleBox10.EmptyStringValue = Double.NaN
        Me.DoubleBox10.ErrorProvider = Nothing
        Me.DoubleBox10.Format = Nothing
        Me.DoubleBox10.Location = New System.Drawing.Point(204, 67)
        Me.DoubleBox10.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.DoubleBox10.MaxExclusive = False
        Me.DoubleBox10.MaxValue = Double.MaxValue
        Me.DoubleBox10.MinExclusive = False
        Me.DoubleBox10.MinValue = Double.MinValue
        Me.DoubleBox10.Name = "DoubleBox10"
        Me.DoubleBox10.Size = New System.Drawing.Size(74, 20)
        Me.DoubleBox10.TabIndex = 7
        Me.DoubleBox10.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(284, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(15, 22)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "%"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label13
        '
        Me.Label13.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(284, 22)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(15, 22)
        Me.Label13.TabIndex = 9
        Me.Label13.Text = "%"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me.Label17.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(284, 44)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(15, 22)
        Me.Label17.TabIndex = 10
        Me.Label17.Text = "%"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label18
        '
        Me.Label18.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(284, 66)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(15, 22)
        Me.Label18.TabIndex = 11
        Me.Label18.Text = "%"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FormSaniParameter
        '
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Name = "FormSaniParameter"
        Me.Size = New System.Drawing.Size(352, 487)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
