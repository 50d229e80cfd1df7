<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormImpairment
    Inherits Evdavik.BaseCtrl.BaseControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents uw As System.Windows.Forms.Label
    Friend WithEvents bwa As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents cur1 As System.Windows.Forms.Label
    Friend WithEvents cur2 As System.Windows.Forms.Label
    Friend WithEvents Fairvalue As System.Windows.Forms.Label
    Friend WithEvents ba As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents np As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents vk As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents ek As System.Windows.Forms.Label
    Friend WithEvents oekEK As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents VorSteuer As System.Windows.Forms.RadioButton
    Friend WithEvents NachSteuer As System.Windows.Forms.RadioButton
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents NW As System.Windows.Forms.Label
    Friend WithEvents eB As System.Windows.Forms.Label
    Friend WithEvents ResultPanel As System.Windows.Forms.Panel
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents gw As System.Windows.Forms.Label
    Friend WithEvents bwa1 As System.Windows.Forms.Label
    Friend WithEvents Result As System.Windows.Forms.Label
    Friend WithEvents ek1 As System.Windows.Forms.Label
    Friend WithEvents Panel13 As System.Windows.Forms.Panel
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents Label70 As System.Windows.Forms.Label
    Friend WithEvents eb1 As System.Windows.Forms.Label
    Friend WithEvents Impairment As System.Windows.Forms.Label
    Friend WithEvents Panel15 As System.Windows.Forms.Panel
    Friend WithEvents Panel16 As System.Windows.Forms.Panel
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents gw1 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Impairment1 As System.Windows.Forms.Label
    Friend WithEvents RestGW As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents ImpairmentGoodwill As System.Windows.Forms.Label
    Friend WithEvents DGNGImpairment As System.Windows.Forms.Label
    Friend WithEvents immVM1 As System.Windows.Forms.Label
    Friend WithEvents DGNGImpairment1 As System.Windows.Forms.Label
    Friend WithEvents RestImmVM As System.Windows.Forms.Label
    Friend WithEvents immVM As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Steuersatz As System.Windows.Forms.Label
    Friend WithEvents WACC As System.Windows.Forms.Label
    Friend WithEvents Eigenkapitalkosten As System.Windows.Forms.Label
    Friend WithEvents Fremdkapitalkosten As System.Windows.Forms.Label
    Friend WithEvents WachstumFix As System.Windows.Forms.Label
    Friend WithEvents Nachfragewachstum As System.Windows.Forms.Label
    Friend WithEvents LaengePhase1 As System.Windows.Forms.Label
    Friend WithEvents Wachstumsrate2 As System.Windows.Forms.Label
    Friend WithEvents Wachstumsrate1 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cur3 As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.uw = New System.Windows.Forms.Label()
        Me.bwa = New Evdavik.BaseCtrl.DoubleBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Steuersatz = New System.Windows.Forms.Label()
        Me.WACC = New System.Windows.Forms.Label()
        Me.Eigenkapitalkosten = New System.Windows.Forms.Label()
        Me.Fremdkapitalkosten = New System.Windows.Forms.Label()
        Me.WachstumFix = New System.Windows.Forms.Label()
        Me.Nachfragewachstum = New System.Windows.Forms.Label()
        Me.LaengePhase1 = New System.Windows.Forms.Label()
        Me.Wachstumsrate2 = New System.Windows.Forms.Label()
        Me.Wachstumsrate1 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.gw1 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Impairment1 = New System.Windows.Forms.Label()
        Me.RestGW = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.cur3 = New System.Windows.Forms.Label()
        Me.immVM = New Evdavik.BaseCtrl.DoubleBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.ek1 = New System.Windows.Forms.Label()
        Me.gw = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.cur1 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ek = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.vk = New Evdavik.BaseCtrl.PercentBox()
        Me.oekEK = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.cur2 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.np = New Evdavik.BaseCtrl.DoubleBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Fairvalue = New System.Windows.Forms.Label()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.ba = New Evdavik.BaseCtrl.PercentBox()
        Me.VorSteuer = New System.Windows.Forms.RadioButton()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.NachSteuer = New System.Windows.Forms.RadioButton()
        Me.NW = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.eB = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.ImpairmentGoodwill = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.DGNGImpairment = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.Impairment = New System.Windows.Forms.Label()
        Me.eb1 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.bwa1 = New System.Windows.Forms.Label()
        Me.Panel15 = New System.Windows.Forms.Panel()
        Me.Panel16 = New System.Windows.Forms.Panel()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.immVM1 = New System.Windows.Forms.Label()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.DGNGImpairment1 = New System.Windows.Forms.Label()
        Me.RestImmVM = New System.Windows.Forms.Label()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.ResultPanel = New System.Windows.Forms.Panel()
        Me.Result = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel15.SuspendLayout()
        Me.ResultPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(16, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(206, 26)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Bilanzwertansatz des Unternehmens aus Sicht des Konzern"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(16, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 20)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Unternehmenswert"
        '
        'uw
        '
        Me.uw.BackColor = System.Drawing.Color.Transparent
        Me.uw.Location = New System.Drawing.Point(270, 14)
        Me.uw.Name = "uw"
        Me.uw.Size = New System.Drawing.Size(100, 16)
        Me.uw.TabIndex = 2
        Me.uw.Text = "uw"
        Me.uw.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'bwa
        '
        Me.bwa.ErrorProvider = Me.ErrorProvider1
        Me.bwa.Location = New System.Drawing.Point(270, 6)
        Me.bwa.MaxValue = Double.MaxValue
        Me.bwa.MinValue = Double.MinValue
        Me.bwa.Name = "bwa"
        Me.bwa.TabIndex = 3
        Me.bwa.Text = "bwa"
        Me.bwa.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.DataMember = Nothing
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Steuersatz, Me.WACC, Me.Eigenkapitalkosten, Me.Fremdkapitalkosten, Me.WachstumFix, Me.Nachfragewachstum, Me.LaengePhase1, Me.Wachstumsrate2, Me.Wachstumsrate1, Me.Label10, Me.Label11, Me.Label12, Me.Label8, Me.Label7, Me.Label6, Me.Label5, Me.Label4, Me.Label3, Me.Panel5, Me.Panel11, Me.Panel10, Me.Panel9, Me.Panel8, Me.Panel7, Me.Panel6, Me.Panel15, Me.ResultPanel})
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(814, 666)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        '
        'Steuersatz
        '
        Me.Steuersatz.Location = New System.Drawing.Point(276, 188)
        Me.Steuersatz.Name = "Steuersatz"
        Me.Steuersatz.Size = New System.Drawing.Size(104, 16)
        Me.Steuersatz.TabIndex = 83
        Me.Steuersatz.Text = "Steuersatz"
        Me.Steuersatz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'WACC
        '
        Me.WACC.Location = New System.Drawing.Point(170, 166)
        Me.WACC.Name = "WACC"
        Me.WACC.Size = New System.Drawing.Size(210, 16)
        Me.WACC.TabIndex = 82
        Me.WACC.Text = "WACC"
        Me.WACC.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Eigenkapitalkosten
        '
        Me.Eigenkapitalkosten.Location = New System.Drawing.Point(276, 134)
        Me.Eigenkapitalkosten.Name = "Eigenkapitalkosten"
        Me.Eigenkapitalkosten.Size = New System.Drawing.Size(104, 32)
        Me.Eigenkapitalkosten.TabIndex = 81
        Me.Eigenkapitalkosten.Text = "Ei"
        Me.Eigenkapitalkosten.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Fremdkapitalkosten
        '
        Me.Fremdkapitalkosten.Location = New System.Drawing.Point(276, 119)
        Me.Fremdkapitalkosten.Name = "Fremdkapitalkosten"
        Me.Fremdkapitalkosten.Size = New System.Drawing.Size(104, 16)
        Me.Fremdkapitalkosten.TabIndex = 80
        Me.Fremdkapitalkosten.Text = "F"
        Me.Fremdkapitalkosten.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'WachstumFix
        '
        Me.WachstumFix.Location = New System.Drawing.Point(276, 98)
        Me.WachstumFix.Name = "WachstumFix"
        Me.WachstumFix.Size = New System.Drawing.Size(104, 16)
        Me.WachstumFix.TabIndex = 79
        Me.WachstumFix.Text = "Wachs"
        Me.WachstumFix.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Nachfragewachstum
        '
        Me.Nachfragewachstum.Location = New System.Drawing.Point(276, 77)
        Me.Nachfragewachstum.Name = "Nachfragewachstum"
        Me.Nachfragewachstum.Size = New System.Drawing.Size(104, 16)
        Me.Nachfragewachstum.TabIndex = 78
        Me.Nachfragewachstum.Text = "Durch"
        Me.Nachfragewachstum.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LaengePhase1
        '
        Me.LaengePhase1.Location = New System.Drawing.Point(276, 56)
        Me.LaengePhase1.Name = "LaengePhase1"
        Me.LaengePhase1.Size = New System.Drawing.Size(104, 16)
        Me.LaengePhase1.TabIndex = 77
        Me.LaengePhase1.Text = "Länge"
        Me.LaengePhase1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Wachstumsrate2
        '
        Me.Wachstumsrate2.Location = New System.Drawing.Point(276, 35)
        Me.Wachstumsrate2.Name = "Wachstumsrate2"
        Me.Wachstumsrate2.Size = New System.Drawing.Size(104, 16)
        Me.Wachstumsrate2.TabIndex = 76
        Me.Wachstumsrate2.Text = "W"
        Me.Wachstumsrate2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Wachstumsrate1
        '
        Me.Wachstumsrate1.Location = New System.Drawing.Point(276, 14)
        Me.Wachstumsrate1.Name = "Wachstumsrate1"
        Me.Wachstumsrate1.Size = New System.Drawing.Size(104, 16)
        Me.Wachstumsrate1.TabIndex = 75
        Me.Wachstumsrate1.Text = "W"
        Me.Wachstumsrate1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(12, 188)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(176, 16)
        Me.Label10.TabIndex = 74
        Me.Label10.Text = "Steuersatz"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(12, 166)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(176, 16)
        Me.Label11.TabIndex = 73
        Me.Label11.Text = "WACC"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(12, 134)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(192, 32)
        Me.Label12.TabIndex = 72
        Me.Label12.Text = "Eigenkapitalkosten (zum gegebenen Verschuldungsgrad)"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(12, 119)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(176, 16)
        Me.Label8.TabIndex = 71
        Me.Label8.Text = "Fremdkapitalkosten"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(12, 98)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(258, 16)
        Me.Label7.TabIndex = 70
        Me.Label7.Text = "Wachstumsrate auch auf fixe Kosten verwenden"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(12, 77)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(238, 16)
        Me.Label6.TabIndex = 69
        Me.Label6.Text = "durchschnittliche Nachfrage-Wachstumsrate"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(12, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(176, 16)
        Me.Label5.TabIndex = 68
        Me.Label5.Text = "Länge Phase 1"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 35)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(176, 16)
        Me.Label4.TabIndex = 67
        Me.Label4.Text = "Wachstumsrate Phase 2"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 14)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(176, 16)
        Me.Label3.TabIndex = 66
        Me.Label3.Text = "Wachstumsrate Phase 1"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel5.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel3, Me.Label32, Me.Label13, Me.gw1, Me.Label29, Me.Impairment1, Me.RestGW, Me.Label35, Me.Label38})
        Me.Panel5.Location = New System.Drawing.Point(412, 296)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(394, 76)
        Me.Panel5.TabIndex = 65
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.Gray
        Me.Panel3.Location = New System.Drawing.Point(4, 46)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(365, 2)
        Me.Panel3.TabIndex = 46
        '
        'Label32
        '
        Me.Label32.BackColor = System.Drawing.Color.Transparent
        Me.Label32.Location = New System.Drawing.Point(16, 8)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(204, 18)
        Me.Label32.TabIndex = 43
        Me.Label32.Text = "Goodwill"
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(16, 56)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(198, 18)
        Me.Label13.TabIndex = 25
        Me.Label13.Text = "Verbleibender Goodwill"
        '
        'gw1
        '
        Me.gw1.BackColor = System.Drawing.Color.Transparent
        Me.gw1.Location = New System.Drawing.Point(270, 8)
        Me.gw1.Name = "gw1"
        Me.gw1.Size = New System.Drawing.Size(100, 16)
        Me.gw1.TabIndex = 51
        Me.gw1.Text = "gw1"
        Me.gw1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label29
        '
        Me.Label29.BackColor = System.Drawing.Color.Transparent
        Me.Label29.Location = New System.Drawing.Point(16, 30)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(140, 16)
        Me.Label29.TabIndex = 16
        Me.Label29.Text = "Impairment auf Goodwill"
        '
        'Impairment1
        '
        Me.Impairment1.BackColor = System.Drawing.Color.Transparent
        Me.Impairment1.Location = New System.Drawing.Point(270, 30)
        Me.Impairment1.Name = "Impairment1"
        Me.Impairment1.Size = New System.Drawing.Size(100, 16)
        Me.Impairment1.TabIndex = 26
        Me.Impairment1.Text = "Impairment1"
        Me.Impairment1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'RestGW
        '
        Me.RestGW.BackColor = System.Drawing.Color.Transparent
        Me.RestGW.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RestGW.Location = New System.Drawing.Point(270, 56)
        Me.RestGW.Name = "RestGW"
        Me.RestGW.Size = New System.Drawing.Size(100, 16)
        Me.RestGW.TabIndex = 47
        Me.RestGW.Text = "RestGW"
        Me.RestGW.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label35
        '
        Me.Label35.Location = New System.Drawing.Point(4, 56)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(16, 16)
        Me.Label35.TabIndex = 45
        Me.Label35.Text = "="
        '
        'Label38
        '
        Me.Label38.Location = New System.Drawing.Point(4, 28)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(16, 16)
        Me.Label38.TabIndex = 49
        Me.Label38.Text = "-"
        '
        'Panel11
        '
        Me.Panel11.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel11.Controls.AddRange(New System.Windows.Forms.Control() {Me.cur3, Me.immVM, Me.Label45, Me.Panel12, Me.Label21, Me.Label39, Me.ek1, Me.gw, Me.Label47, Me.bwa, Me.cur1, Me.Label41, Me.Label48, Me.Label50})
        Me.Panel11.Location = New System.Drawing.Point(412, 12)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(394, 120)
        Me.Panel11.TabIndex = 62
        '
        'cur3
        '
        Me.cur3.Location = New System.Drawing.Point(372, 44)
        Me.cur3.Name = "cur3"
        Me.cur3.Size = New System.Drawing.Size(20, 14)
        Me.cur3.TabIndex = 54
        Me.cur3.Text = "cur"
        '
        'immVM
        '
        Me.immVM.ErrorProvider = Me.ErrorProvider1
        Me.immVM.Location = New System.Drawing.Point(270, 40)
        Me.immVM.MaxValue = Double.MaxValue
        Me.immVM.MinValue = Double.MinValue
        Me.immVM.Name = "immVM"
        Me.immVM.TabIndex = 53
        Me.immVM.Text = "immVM"
        Me.immVM.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label45
        '
        Me.Label45.Location = New System.Drawing.Point(16, 38)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(248, 26)
        Me.Label45.TabIndex = 51
        Me.Label45.Text = "sonstige Immaterielle Vermögensgegenstände des Unternehmens aus Sicht des Konzerns"
        '
        'Panel12
        '
        Me.Panel12.BackColor = System.Drawing.Color.Gray
        Me.Panel12.Location = New System.Drawing.Point(4, 90)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(365, 2)
        Me.Panel12.TabIndex = 46
        '
        'Label21
        '
        Me.Label21.BackColor = System.Drawing.Color.Transparent
        Me.Label21.Location = New System.Drawing.Point(16, 8)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(204, 30)
        Me.Label21.TabIndex = 43
        Me.Label21.Text = "Bilanzwertansatz des Unternehmens aus Sicht des Konzern"
        '
        'Label39
        '
        Me.Label39.BackColor = System.Drawing.Color.Transparent
        Me.Label39.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.Location = New System.Drawing.Point(16, 96)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(140, 20)
        Me.Label39.TabIndex = 25
        Me.Label39.Text = "Goodwill"
        '
        'ek1
        '
        Me.ek1.BackColor = System.Drawing.Color.Transparent
        Me.ek1.Location = New System.Drawing.Point(270, 74)
        Me.ek1.Name = "ek1"
        Me.ek1.Size = New System.Drawing.Size(100, 16)
        Me.ek1.TabIndex = 26
        Me.ek1.Text = "ek1"
        Me.ek1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'gw
        '
        Me.gw.BackColor = System.Drawing.Color.Transparent
        Me.gw.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gw.Location = New System.Drawing.Point(270, 98)
        Me.gw.Name = "gw"
        Me.gw.Size = New System.Drawing.Size(100, 16)
        Me.gw.TabIndex = 47
        Me.gw.Text = "gw"
        Me.gw.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label47
        '
        Me.Label47.Location = New System.Drawing.Point(4, 94)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(16, 16)
        Me.Label47.TabIndex = 45
        Me.Label47.Text = "="
        '
        'cur1
        '
        Me.cur1.Location = New System.Drawing.Point(372, 8)
        Me.cur1.Name = "cur1"
        Me.cur1.Size = New System.Drawing.Size(20, 14)
        Me.cur1.TabIndex = 5
        Me.cur1.Text = "cur"
        '
        'Label41
        '
        Me.Label41.BackColor = System.Drawing.Color.Transparent
        Me.Label41.Location = New System.Drawing.Point(16, 74)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(198, 20)
        Me.Label41.TabIndex = 16
        Me.Label41.Text = "bilanzielles Eigenkapital"
        '
        'Label48
        '
        Me.Label48.Location = New System.Drawing.Point(4, 72)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(16, 16)
        Me.Label48.TabIndex = 49
        Me.Label48.Text = "-"
        '
        'Label50
        '
        Me.Label50.Location = New System.Drawing.Point(4, 38)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(16, 16)
        Me.Label50.TabIndex = 52
        Me.Label50.Text = "-"
        '
        'Panel10
        '
        Me.Panel10.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel10.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel1, Me.ek, Me.Label9, Me.vk, Me.oekEK, Me.Label14, Me.Label15, Me.Label17, Me.Label16, Me.Label18})
        Me.Panel10.Location = New System.Drawing.Point(8, 212)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(394, 78)
        Me.Panel10.TabIndex = 61
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Gray
        Me.Panel1.Location = New System.Drawing.Point(4, 52)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(365, 2)
        Me.Panel1.TabIndex = 31
        '
        'ek
        '
        Me.ek.BackColor = System.Drawing.Color.Transparent
        Me.ek.Location = New System.Drawing.Point(270, 4)
        Me.ek.Name = "ek"
        Me.ek.Size = New System.Drawing.Size(100, 16)
        Me.ek.TabIndex = 19
        Me.ek.Text = "ek"
        Me.ek.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(16, 4)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(148, 18)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Bilanzielles Eigenkapital"
        '
        'vk
        '
        Me.vk.ErrorProvider = Me.ErrorProvider1
        Me.vk.Location = New System.Drawing.Point(270, 26)
        Me.vk.MaxValue = 100.0R
        Me.vk.MinValue = -100.0R
        Me.vk.Name = "vk"
        Me.vk.TabIndex = 21
        Me.vk.Text = ""
        Me.vk.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'oekEK
        '
        Me.oekEK.BackColor = System.Drawing.Color.Transparent
        Me.oekEK.Location = New System.Drawing.Point(270, 58)
        Me.oekEK.Name = "oekEK"
        Me.oekEK.Size = New System.Drawing.Size(100, 16)
        Me.oekEK.TabIndex = 24
        Me.oekEK.Text = "oekEK"
        Me.oekEK.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(372, 28)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(24, 14)
        Me.Label14.TabIndex = 22
        Me.Label14.Text = "%"
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(16, 22)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(140, 26)
        Me.Label15.TabIndex = 20
        Me.Label15.Text = "Verkehrskorrektur des bilanziellen Eigenkapitals"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(4, 26)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(16, 16)
        Me.Label17.TabIndex = 29
        Me.Label17.Text = "+"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(16, 58)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(264, 18)
        Me.Label16.TabIndex = 23
        Me.Label16.Text = "Ökonomisches Eigenkapital"
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(4, 56)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(16, 16)
        Me.Label18.TabIndex = 30
        Me.Label18.Text = "="
        '
        'Panel9
        '
        Me.Panel9.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel9.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label19, Me.cur2, Me.Label22, Me.np, Me.Label25, Me.Fairvalue})
        Me.Panel9.Location = New System.Drawing.Point(8, 296)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(394, 62)
        Me.Panel9.TabIndex = 60
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.Color.Transparent
        Me.Label19.Location = New System.Drawing.Point(128, 30)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(154, 26)
        Me.Label19.TabIndex = 32
        Me.Label19.Text = "ökonomisches Eigenkapital Netto Veräußerungspreis"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cur2
        '
        Me.cur2.Location = New System.Drawing.Point(372, 8)
        Me.cur2.Name = "cur2"
        Me.cur2.Size = New System.Drawing.Size(20, 14)
        Me.cur2.TabIndex = 8
        Me.cur2.Text = "cur"
        '
        'Label22
        '
        Me.Label22.BackColor = System.Drawing.Color.Transparent
        Me.Label22.Location = New System.Drawing.Point(16, 6)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(140, 20)
        Me.Label22.TabIndex = 6
        Me.Label22.Text = "Netto Veräußerungspreis"
        '
        'np
        '
        Me.np.ErrorProvider = Me.ErrorProvider1
        Me.np.Location = New System.Drawing.Point(270, 6)
        Me.np.MaxValue = Double.MaxValue
        Me.np.MinValue = Double.MinValue
        Me.np.Name = "np"
        Me.np.TabIndex = 7
        Me.np.Text = "np"
        Me.np.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label25
        '
        Me.Label25.BackColor = System.Drawing.Color.Transparent
        Me.Label25.Location = New System.Drawing.Point(16, 30)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(122, 26)
        Me.Label25.TabIndex = 12
        Me.Label25.Text = "Fair Value = Maximum"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Fairvalue
        '
        Me.Fairvalue.BackColor = System.Drawing.Color.Transparent
        Me.Fairvalue.Location = New System.Drawing.Point(270, 30)
        Me.Fairvalue.Name = "Fairvalue"
        Me.Fairvalue.Size = New System.Drawing.Size(100, 26)
        Me.Fairvalue.TabIndex = 13
        Me.Fairvalue.Text = "FairValue"
        Me.Fairvalue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel8
        '
        Me.Panel8.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel8.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label24, Me.ba, Me.Label2, Me.VorSteuer, Me.uw, Me.Label43, Me.Label27, Me.NachSteuer, Me.NW, Me.Panel4, Me.Label30, Me.Label42})
        Me.Panel8.Location = New System.Drawing.Point(8, 366)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(394, 94)
        Me.Panel8.TabIndex = 59
        '
        'Label24
        '
        Me.Label24.BackColor = System.Drawing.Color.Transparent
        Me.Label24.Location = New System.Drawing.Point(16, 38)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(242, 20)
        Me.Label24.TabIndex = 9
        Me.Label24.Text = "Bewertungsabschlag für fehlende Fungibilität"
        '
        'ba
        '
        Me.ba.ErrorProvider = Me.ErrorProvider1
        Me.ba.Location = New System.Drawing.Point(270, 38)
        Me.ba.MaxValue = 100.0R
        Me.ba.MinValue = 0.0R
        Me.ba.Name = "ba"
        Me.ba.TabIndex = 10
        Me.ba.Text = "ba"
        Me.ba.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'VorSteuer
        '
        Me.VorSteuer.Location = New System.Drawing.Point(130, 2)
        Me.VorSteuer.Name = "VorSteuer"
        Me.VorSteuer.Size = New System.Drawing.Size(142, 18)
        Me.VorSteuer.TabIndex = 27
        Me.VorSteuer.Text = "Vorsteuerbetrachtung"
        '
        'Label43
        '
        Me.Label43.Location = New System.Drawing.Point(4, 38)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(16, 16)
        Me.Label43.TabIndex = 53
        Me.Label43.Text = "-"
        '
        'Label27
        '
        Me.Label27.BackColor = System.Drawing.Color.Transparent
        Me.Label27.Location = New System.Drawing.Point(16, 68)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(140, 20)
        Me.Label27.TabIndex = 14
        Me.Label27.Text = "Nutzungswert"
        '
        'NachSteuer
        '
        Me.NachSteuer.Location = New System.Drawing.Point(130, 18)
        Me.NachSteuer.Name = "NachSteuer"
        Me.NachSteuer.Size = New System.Drawing.Size(146, 18)
        Me.NachSteuer.TabIndex = 28
        Me.NachSteuer.Text = "Nachsteuerbetrachtung"
        '
        'NW
        '
        Me.NW.BackColor = System.Drawing.Color.Transparent
        Me.NW.Location = New System.Drawing.Point(270, 70)
        Me.NW.Name = "NW"
        Me.NW.Size = New System.Drawing.Size(100, 16)
        Me.NW.TabIndex = 15
        Me.NW.Text = "nw"
        Me.NW.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.Gray
        Me.Panel4.Location = New System.Drawing.Point(4, 62)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(365, 2)
        Me.Panel4.TabIndex = 55
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(372, 40)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(14, 14)
        Me.Label30.TabIndex = 11
        Me.Label30.Text = "%"
        '
        'Label42
        '
        Me.Label42.Location = New System.Drawing.Point(4, 68)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(16, 16)
        Me.Label42.TabIndex = 54
        Me.Label42.Text = "="
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel7.Controls.AddRange(New System.Windows.Forms.Control() {Me.eB, Me.Label20, Me.Label23})
        Me.Panel7.Location = New System.Drawing.Point(8, 468)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(394, 44)
        Me.Panel7.TabIndex = 58
        '
        'eB
        '
        Me.eB.BackColor = System.Drawing.Color.Transparent
        Me.eB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.eB.Location = New System.Drawing.Point(270, 10)
        Me.eB.Name = "eB"
        Me.eB.Size = New System.Drawing.Size(100, 26)
        Me.eB.TabIndex = 34
        Me.eB.Text = "eB"
        Me.eB.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.Color.Transparent
        Me.Label20.Location = New System.Drawing.Point(170, 10)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(94, 26)
        Me.Label20.TabIndex = 36
        Me.Label20.Text = "Fair Value Nutzungswert"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label23
        '
        Me.Label23.BackColor = System.Drawing.Color.Transparent
        Me.Label23.Location = New System.Drawing.Point(16, 10)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(162, 26)
        Me.Label23.TabIndex = 35
        Me.Label23.Text = "erzielbarer Betrag = Maximum"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel6.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label36, Me.ImpairmentGoodwill, Me.Label37, Me.DGNGImpairment, Me.Label28, Me.Panel13, Me.Label33, Me.Label31, Me.Label70, Me.Impairment, Me.Label1, Me.eb1, Me.Label26, Me.bwa1})
        Me.Panel6.Location = New System.Drawing.Point(412, 142)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(394, 146)
        Me.Panel6.TabIndex = 57
        '
        'Label36
        '
        Me.Label36.BackColor = System.Drawing.Color.Transparent
        Me.Label36.Location = New System.Drawing.Point(16, 88)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(57, 18)
        Me.Label36.TabIndex = 59
        Me.Label36.Text = "davon"
        '
        'ImpairmentGoodwill
        '
        Me.ImpairmentGoodwill.BackColor = System.Drawing.Color.Transparent
        Me.ImpairmentGoodwill.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ImpairmentGoodwill.Location = New System.Drawing.Point(272, 104)
        Me.ImpairmentGoodwill.Name = "ImpairmentGoodwill"
        Me.ImpairmentGoodwill.Size = New System.Drawing.Size(100, 16)
        Me.ImpairmentGoodwill.TabIndex = 58
        Me.ImpairmentGoodwill.Text = "ImpairmentGoodwill"
        Me.ImpairmentGoodwill.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label37
        '
        Me.Label37.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(16, 72)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(72, 16)
        Me.Label37.TabIndex = 57
        Me.Label37.Text = "Impairment"
        '
        'DGNGImpairment
        '
        Me.DGNGImpairment.BackColor = System.Drawing.Color.Transparent
        Me.DGNGImpairment.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DGNGImpairment.Location = New System.Drawing.Point(272, 128)
        Me.DGNGImpairment.Name = "DGNGImpairment"
        Me.DGNGImpairment.Size = New System.Drawing.Size(100, 16)
        Me.DGNGImpairment.TabIndex = 55
        Me.DGNGImpairment.Text = "DGNGImpairment"
        Me.DGNGImpairment.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label28
        '
        Me.Label28.BackColor = System.Drawing.Color.Transparent
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(32, 128)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(240, 16)
        Me.Label28.TabIndex = 54
        Me.Label28.Text = "durch Goodwill nicht gedeckter Impairment"
        '
        'Panel13
        '
        Me.Panel13.BackColor = System.Drawing.Color.Gray
        Me.Panel13.Location = New System.Drawing.Point(6, 62)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(365, 2)
        Me.Panel13.TabIndex = 53
        '
        'Label33
        '
        Me.Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(32, 104)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(208, 16)
        Me.Label33.TabIndex = 39
        Me.Label33.Text = "Impairment auf Goodwill"
        '
        'Label31
        '
        Me.Label31.Location = New System.Drawing.Point(4, 72)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(16, 16)
        Me.Label31.TabIndex = 41
        Me.Label31.Text = "="
        '
        'Label70
        '
        Me.Label70.BackColor = System.Drawing.Color.Transparent
        Me.Label70.Location = New System.Drawing.Point(16, 42)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(140, 16)
        Me.Label70.TabIndex = 37
        Me.Label70.Text = "erzielbarer Betrag"
        '
        'Impairment
        '
        Me.Impairment.BackColor = System.Drawing.Color.Transparent
        Me.Impairment.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Impairment.Location = New System.Drawing.Point(272, 72)
        Me.Impairment.Name = "Impairment"
        Me.Impairment.Size = New System.Drawing.Size(100, 16)
        Me.Impairment.TabIndex = 17
        Me.Impairment.Text = "Impairment"
        Me.Impairment.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'eb1
        '
        Me.eb1.BackColor = System.Drawing.Color.Transparent
        Me.eb1.Location = New System.Drawing.Point(272, 42)
        Me.eb1.Name = "eb1"
        Me.eb1.Size = New System.Drawing.Size(100, 16)
        Me.eb1.TabIndex = 52
        Me.eb1.Text = "eb1"
        Me.eb1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(4, 42)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(16, 16)
        Me.Label26.TabIndex = 38
        Me.Label26.Text = "-"
        '
        'bwa1
        '
        Me.bwa1.BackColor = System.Drawing.Color.Transparent
        Me.bwa1.Location = New System.Drawing.Point(272, 16)
        Me.bwa1.Name = "bwa1"
        Me.bwa1.Size = New System.Drawing.Size(100, 16)
        Me.bwa1.TabIndex = 51
        Me.bwa1.Text = "bwa1"
        Me.bwa1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel15
        '
        Me.Panel15.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel15.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel16, Me.Label53, Me.Label54, Me.immVM1, Me.Label56, Me.DGNGImpairment1, Me.RestImmVM, Me.Label60})
        Me.Panel15.Location = New System.Drawing.Point(412, 380)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Size = New System.Drawing.Size(394, 132)
        Me.Panel15.TabIndex = 64
        '
        'Panel16
        '
        Me.Panel16.BackColor = System.Drawing.Color.Gray
        Me.Panel16.Location = New System.Drawing.Point(4, 72)
        Me.Panel16.Name = "Panel16"
        Me.Panel16.Size = New System.Drawing.Size(365, 2)
        Me.Panel16.TabIndex = 46
        '
        'Label53
        '
        Me.Label53.BackColor = System.Drawing.Color.Transparent
        Me.Label53.Location = New System.Drawing.Point(16, 8)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(240, 24)
        Me.Label53.TabIndex = 43
        Me.Label53.Text = "sonstige Immaterielle Vermögensgegenstände des Unternehmens aus Sicht des Konzerns"
        '
        'Label54
        '
        Me.Label54.BackColor = System.Drawing.Color.Transparent
        Me.Label54.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label54.Location = New System.Drawing.Point(16, 82)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(232, 46)
        Me.Label54.TabIndex = 25
        Me.Label54.Text = "Verbleibende sonstige Immaterielle Vermögensgegenstände des Unternehmens aus Sicht des Konzerns"
        '
        'immVM1
        '
        Me.immVM1.BackColor = System.Drawing.Color.Transparent
        Me.immVM1.Location = New System.Drawing.Point(272, 16)
        Me.immVM1.Name = "immVM1"
        Me.immVM1.Size = New System.Drawing.Size(100, 16)
        Me.immVM1.TabIndex = 51
        Me.immVM1.Text = "immVM1"
        Me.immVM1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label56
        '
        Me.Label56.BackColor = System.Drawing.Color.Transparent
        Me.Label56.Location = New System.Drawing.Point(16, 40)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(200, 28)
        Me.Label56.TabIndex = 16
        Me.Label56.Text = "durch Goodwill nicht gedeckter Impairment"
        '
        'DGNGImpairment1
        '
        Me.DGNGImpairment1.BackColor = System.Drawing.Color.Transparent
        Me.DGNGImpairment1.Location = New System.Drawing.Point(260, 48)
        Me.DGNGImpairment1.Name = "DGNGImpairment1"
        Me.DGNGImpairment1.Size = New System.Drawing.Size(112, 16)
        Me.DGNGImpairment1.TabIndex = 26
        Me.DGNGImpairment1.Text = "DGNGImpairment1"
        Me.DGNGImpairment1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'RestImmVM
        '
        Me.RestImmVM.BackColor = System.Drawing.Color.Transparent
        Me.RestImmVM.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RestImmVM.Location = New System.Drawing.Point(272, 98)
        Me.RestImmVM.Name = "RestImmVM"
        Me.RestImmVM.Size = New System.Drawing.Size(100, 16)
        Me.RestImmVM.TabIndex = 47
        Me.RestImmVM.Text = "RestImmVM"
        Me.RestImmVM.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label60
        '
        Me.Label60.Location = New System.Drawing.Point(4, 40)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(16, 16)
        Me.Label60.TabIndex = 49
        Me.Label60.Text = "-"
        '
        'ResultPanel
        '
        Me.ResultPanel.BackColor = System.Drawing.Color.Gainsboro
        Me.ResultPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.Result})
        Me.ResultPanel.DockPadding.All = 5
        Me.ResultPanel.Location = New System.Drawing.Point(6, 520)
        Me.ResultPanel.Name = "ResultPanel"
        Me.ResultPanel.Size = New System.Drawing.Size(800, 142)
        Me.ResultPanel.TabIndex = 7
        '
        'Result
        '
        Me.Result.BackColor = System.Drawing.Color.Transparent
        Me.Result.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Result.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Result.Location = New System.Drawing.Point(5, 5)
        Me.Result.Name = "Result"
        Me.Result.Size = New System.Drawing.Size(790, 132)
        Me.Result.TabIndex = 1
        Me.Result.Text = "Label21"
        Me.Result.UseMnemonic = False
        '
        'FormImpairment
        '
        Me.AutoScroll = True
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox1})
        Me.Name = "FormImpairment"
        Me.Size = New System.Drawing.Size(818, 670)
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel11.ResumeLayout(False)
        Me.Panel10.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel15.ResumeLayout(False)
        Me.ResultPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
