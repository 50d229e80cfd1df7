Partial Class FormAnlageGeneric
  Inherits Evdavik.BaseCtrl.BaseControl

  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  ' Wird vom Windows Form Designer benötigt.
  Private components As System.ComponentModel.IContainer

  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents Bezeichnung As System.Windows.Forms.TextBox
  Friend WithEvents DataGrid2 As System.Windows.Forms.DataGrid
  Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
  Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
  Friend WithEvents Label6 As System.Windows.Forms.Label
  Friend WithEvents Label7 As System.Windows.Forms.Label
  Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label8 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents cur1 As System.Windows.Forms.Label
  Friend WithEvents cur3 As System.Windows.Forms.Label
  Friend WithEvents cur4 As System.Windows.Forms.Label
  Friend WithEvents FirstInvestitionManuell As System.Windows.Forms.CheckBox
  Friend WithEvents ParameterUmsatz As Evdavik.BaseCtrl.DoubleBox
  Friend WithEvents ParameterAfA As Evdavik.BaseCtrl.DoubleBox
  Friend WithEvents RadioInvestition2 As System.Windows.Forms.RadioButton
  Friend WithEvents RadioInvestition1 As System.Windows.Forms.RadioButton
  Friend WithEvents RadioAfa3 As System.Windows.Forms.RadioButton
  Friend WithEvents RadioAfa2 As System.Windows.Forms.RadioButton
  Friend WithEvents RadioAfa1 As System.Windows.Forms.RadioButton
  Friend WithEvents AHK As Evdavik.BaseCtrl.DoubleBox
  Friend WithEvents FirstInvestition As Evdavik.BaseCtrl.DoubleBox
  Friend WithEvents FirstAbschreibung As Evdavik.BaseCtrl.DoubleBox
  Friend WithEvents FirstAbschreibungManuell As System.Windows.Forms.CheckBox
  Friend WithEvents AfaPercent As Evdavik.BaseCtrl.DoubleBox
  Friend WithEvents PanelInvestition As System.Windows.Forms.Panel
  Friend WithEvents PanelAbschreibung As System.Windows.Forms.Panel
  Friend WithEvents FormInstrumente1 As Anlagespiegel.FormInstrumente
  Friend WithEvents DateTimeBegin As System.Windows.Forms.Label
  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.Bezeichnung = New System.Windows.Forms.TextBox()
    Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.DataGrid2 = New System.Windows.Forms.DataGrid()
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.GroupBox1 = New System.Windows.Forms.GroupBox()
    Me.PanelInvestition = New System.Windows.Forms.Panel()
    Me.FirstInvestition = New Evdavik.BaseCtrl.DoubleBox()
    Me.FirstInvestitionManuell = New System.Windows.Forms.CheckBox()
    Me.ParameterAfA = New Evdavik.BaseCtrl.DoubleBox()
    Me.ParameterUmsatz = New Evdavik.BaseCtrl.DoubleBox()
    Me.cur3 = New System.Windows.Forms.Label()
    Me.Label7 = New System.Windows.Forms.Label()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.RadioInvestition2 = New System.Windows.Forms.RadioButton()
    Me.RadioInvestition1 = New System.Windows.Forms.RadioButton()
    Me.GroupBox2 = New System.Windows.Forms.GroupBox()
    Me.PanelAbschreibung = New System.Windows.Forms.Panel()
    Me.FirstAbschreibung = New Evdavik.BaseCtrl.DoubleBox()
    Me.AfaPercent = New Evdavik.BaseCtrl.DoubleBox()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.FirstAbschreibungManuell = New System.Windows.Forms.CheckBox()
    Me.Label8 = New System.Windows.Forms.Label()
    Me.cur4 = New System.Windows.Forms.Label()
    Me.RadioAfa3 = New System.Windows.Forms.RadioButton()
    Me.RadioAfa2 = New System.Windows.Forms.RadioButton()
    Me.RadioAfa1 = New System.Windows.Forms.RadioButton()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.AHK = New Evdavik.BaseCtrl.DoubleBox()
    Me.cur1 = New System.Windows.Forms.Label()
    Me.FormInstrumente1 = New Anlagespiegel.FormInstrumente()
    Me.DateTimeBegin = New System.Windows.Forms.Label()
    CType(Me.DataGrid2, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.GroupBox1.SuspendLayout()
    Me.PanelInvestition.SuspendLayout()
    Me.GroupBox2.SuspendLayout()
    Me.PanelAbschreibung.SuspendLayout()
    Me.SuspendLayout()
    '
    'Bezeichnung
    '
    Me.Bezeichnung.Location = New System.Drawing.Point(4, 16)
    Me.Bezeichnung.Name = "Bezeichnung"
    Me.Bezeichnung.ReadOnly = True
    Me.Bezeichnung.Size = New System.Drawing.Size(266, 20)
    Me.Bezeichnung.TabIndex = 1
    Me.Bezeichnung.Text = ""
    '
    'Label1
    '
    Me.Label1.BackColor = System.Drawing.Color.Transparent
    Me.Label1.Location = New System.Drawing.Point(6, 0)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(98, 16)
    Me.Label1.TabIndex = 3
    Me.Label1.Text = "Bezeichnung"
    '
    'Label4
    '
    Me.Label4.BackColor = System.Drawing.Color.Transparent
    Me.Label4.Location = New System.Drawing.Point(280, 0)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(110, 14)
    Me.Label4.TabIndex = 7
    Me.Label4.Text = "Anschaffungsdatum"
    '
    'DataGrid2
    '
    Me.DataGrid2.AllowNavigation = False
    Me.DataGrid2.AllowSorting = False
    Me.DataGrid2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.DataGrid2.CaptionText = "Zahlungsreihe pro Bilanzperiode in EUR"
    Me.DataGrid2.CausesValidation = False
    Me.DataGrid2.DataMember = ""
    Me.DataGrid2.HeaderForeColor = System.Drawing.SystemColors.ControlText
    Me.DataGrid2.Location = New System.Drawing.Point(6, 220)
    Me.DataGrid2.Name = "DataGrid2"
    Me.DataGrid2.RowHeadersVisible = False
    Me.DataGrid2.Size = New System.Drawing.Size(790, 230)
    Me.DataGrid2.TabIndex = 26
    '
    'GroupBox1
    '
    Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
    Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.PanelInvestition, Me.RadioInvestition2, Me.RadioInvestition1})
    Me.GroupBox1.Location = New System.Drawing.Point(6, 36)
    Me.GroupBox1.Name = "GroupBox1"
    Me.GroupBox1.Size = New System.Drawing.Size(554, 88)
    Me.GroupBox1.TabIndex = 34
    Me.GroupBox1.TabStop = False
    Me.GroupBox1.Text = "Investition"
    '
    'PanelInvestition
    '
    Me.PanelInvestition.Controls.AddRange(New System.Windows.Forms.Control() {Me.FirstInvestition, Me.FirstInvestitionManuell, Me.ParameterAfA, Me.ParameterUmsatz, Me.cur3, Me.Label7, Me.Label6})
    Me.PanelInvestition.Location = New System.Drawing.Point(128, 32)
    Me.PanelInvestition.Name = "PanelInvestition"
    Me.PanelInvestition.Size = New System.Drawing.Size(412, 54)
    Me.PanelInvestition.TabIndex = 43
    '
    'FirstInvestition
    '
    Me.FirstInvestition.ErrorProvider = Me.ErrorProvider1
    Me.FirstInvestition.Location = New System.Drawing.Point(280, 32)
    Me.FirstInvestition.MaxValue = 1.7976931348623157E+308
    Me.FirstInvestition.MinValue = -1.7976931348623157E+308
    Me.FirstInvestition.Name = "FirstInvestition"
    Me.FirstInvestition.Size = New System.Drawing.Size(72, 20)
    Me.FirstInvestition.TabIndex = 8
    Me.FirstInvestition.Text = ""
    Me.FirstInvestition.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'FirstInvestitionManuell
    '
    Me.FirstInvestitionManuell.Location = New System.Drawing.Point(240, 4)
    Me.FirstInvestitionManuell.Name = "FirstInvestitionManuell"
    Me.FirstInvestitionManuell.Size = New System.Drawing.Size(174, 26)
    Me.FirstInvestitionManuell.TabIndex = 7
    Me.FirstInvestitionManuell.Text = "im Anschaffungsjahr manuell"
    '
    'ParameterAfA
    '
    Me.ParameterAfA.ErrorProvider = Me.ErrorProvider1
    Me.ParameterAfA.Location = New System.Drawing.Point(156, 6)
    Me.ParameterAfA.MaxValue = 1.7976931348623157E+308
    Me.ParameterAfA.MinValue = -1.7976931348623157E+308
    Me.ParameterAfA.Name = "ParameterAfA"
    Me.ParameterAfA.Size = New System.Drawing.Size(54, 20)
    Me.ParameterAfA.TabIndex = 3
    Me.ParameterAfA.Text = ""
    Me.ParameterAfA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'ParameterUmsatz
    '
    Me.ParameterUmsatz.ErrorProvider = Me.ErrorProvider1
    Me.ParameterUmsatz.Location = New System.Drawing.Point(156, 30)
    Me.ParameterUmsatz.MaxValue = 1.7976931348623157E+308
    Me.ParameterUmsatz.MinValue = -1.7976931348623157E+308
    Me.ParameterUmsatz.Name = "ParameterUmsatz"
    Me.ParameterUmsatz.Size = New System.Drawing.Size(54, 20)
    Me.ParameterUmsatz.TabIndex = 4
    Me.ParameterUmsatz.Text = ""
    Me.ParameterUmsatz.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'cur3
    '
    Me.cur3.Location = New System.Drawing.Point(356, 34)
    Me.cur3.Name = "cur3"
    Me.cur3.Size = New System.Drawing.Size(38, 14)
    Me.cur3.TabIndex = 42
    Me.cur3.Text = "EUR"
    '
    'Label7
    '
    Me.Label7.Location = New System.Drawing.Point(8, 30)
    Me.Label7.Name = "Label7"
    Me.Label7.Size = New System.Drawing.Size(146, 14)
    Me.Label7.TabIndex = 6
    Me.Label7.Text = "Parameter Umsatzänderung"
    Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'Label6
    '
    Me.Label6.Location = New System.Drawing.Point(26, 8)
    Me.Label6.Name = "Label6"
    Me.Label6.Size = New System.Drawing.Size(126, 14)
    Me.Label6.TabIndex = 5
    Me.Label6.Text = "Ersatzinvestitionsrate"
    Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'RadioInvestition2
    '
    Me.RadioInvestition2.Location = New System.Drawing.Point(14, 36)
    Me.RadioInvestition2.Name = "RadioInvestition2"
    Me.RadioInvestition2.Size = New System.Drawing.Size(104, 18)
    Me.RadioInvestition2.TabIndex = 1
    Me.RadioInvestition2.Text = "Investitionsregel"
    '
    'RadioInvestition1
    '
    Me.RadioInvestition1.Location = New System.Drawing.Point(14, 12)
    Me.RadioInvestition1.Name = "RadioInvestition1"
    Me.RadioInvestition1.TabIndex = 0
    Me.RadioInvestition1.Text = "Manuell"
    '
    'GroupBox2
    '
    Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
    Me.GroupBox2.Controls.AddRange(New System.Windows.Forms.Control() {Me.PanelAbschreibung, Me.RadioAfa3, Me.RadioAfa2, Me.RadioAfa1})
    Me.GroupBox2.Location = New System.Drawing.Point(6, 128)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.Size = New System.Drawing.Size(554, 88)
    Me.GroupBox2.TabIndex = 35
    Me.GroupBox2.TabStop = False
    Me.GroupBox2.Text = "Abschreibung"
    '
    'PanelAbschreibung
    '
    Me.PanelAbschreibung.Controls.AddRange(New System.Windows.Forms.Control() {Me.FirstAbschreibung, Me.AfaPercent, Me.Label3, Me.FirstAbschreibungManuell, Me.Label8, Me.cur4})
    Me.PanelAbschreibung.Location = New System.Drawing.Point(212, 28)
    Me.PanelAbschreibung.Name = "PanelAbschreibung"
    Me.PanelAbschreibung.Size = New System.Drawing.Size(336, 58)
    Me.PanelAbschreibung.TabIndex = 43
    '
    'FirstAbschreibung
    '
    Me.FirstAbschreibung.ErrorProvider = Me.ErrorProvider1
    Me.FirstAbschreibung.Location = New System.Drawing.Point(198, 34)
    Me.FirstAbschreibung.MaxValue = 1.7976931348623157E+308
    Me.FirstAbschreibung.MinValue = -1.7976931348623157E+308
    Me.FirstAbschreibung.Name = "FirstAbschreibung"
    Me.FirstAbschreibung.Size = New System.Drawing.Size(72, 20)
    Me.FirstAbschreibung.TabIndex = 10
    Me.FirstAbschreibung.Text = ""
    Me.FirstAbschreibung.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'AfaPercent
    '
    Me.AfaPercent.ErrorProvider = Me.ErrorProvider1
    Me.AfaPercent.Location = New System.Drawing.Point(74, 22)
    Me.AfaPercent.MaxValue = 1.7976931348623157E+308
    Me.AfaPercent.MinValue = -1.7976931348623157E+308
    Me.AfaPercent.Name = "AfaPercent"
    Me.AfaPercent.Size = New System.Drawing.Size(54, 20)
    Me.AfaPercent.TabIndex = 4
    Me.AfaPercent.Text = ""
    Me.AfaPercent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'Label3
    '
    Me.Label3.Location = New System.Drawing.Point(6, 22)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(64, 14)
    Me.Label3.TabIndex = 6
    Me.Label3.Text = "Prozentsatz"
    Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'FirstAbschreibungManuell
    '
    Me.FirstAbschreibungManuell.Location = New System.Drawing.Point(158, 6)
    Me.FirstAbschreibungManuell.Name = "FirstAbschreibungManuell"
    Me.FirstAbschreibungManuell.Size = New System.Drawing.Size(174, 26)
    Me.FirstAbschreibungManuell.TabIndex = 9
    Me.FirstAbschreibungManuell.Text = "im Anschaffungsjahr manuell"
    '
    'Label8
    '
    Me.Label8.Location = New System.Drawing.Point(130, 24)
    Me.Label8.Name = "Label8"
    Me.Label8.Size = New System.Drawing.Size(22, 14)
    Me.Label8.TabIndex = 8
    Me.Label8.Text = "%"
    Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'cur4
    '
    Me.cur4.Location = New System.Drawing.Point(272, 34)
    Me.cur4.Name = "cur4"
    Me.cur4.Size = New System.Drawing.Size(38, 14)
    Me.cur4.TabIndex = 42
    Me.cur4.Text = "EUR"
    '
    'RadioAfa3
    '
    Me.RadioAfa3.Location = New System.Drawing.Point(14, 66)
    Me.RadioAfa3.Name = "RadioAfa3"
    Me.RadioAfa3.Size = New System.Drawing.Size(192, 18)
    Me.RadioAfa3.TabIndex = 7
    Me.RadioAfa3.Text = "in % des Buchwertes am Anfang"
    '
    'RadioAfa2
    '
    Me.RadioAfa2.Location = New System.Drawing.Point(14, 42)
    Me.RadioAfa2.Name = "RadioAfa2"
    Me.RadioAfa2.Size = New System.Drawing.Size(194, 18)
    Me.RadioAfa2.TabIndex = 1
    Me.RadioAfa2.Text = "in % des AHK am Periodenanfang"
    '
    'RadioAfa1
    '
    Me.RadioAfa1.Location = New System.Drawing.Point(14, 16)
    Me.RadioAfa1.Name = "RadioAfa1"
    Me.RadioAfa1.TabIndex = 0
    Me.RadioAfa1.Text = "Manuell"
    '
    'Label2
    '
    Me.Label2.BackColor = System.Drawing.Color.Transparent
    Me.Label2.Location = New System.Drawing.Point(386, 0)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(196, 14)
    Me.Label2.TabIndex = 36
    Me.Label2.Text = "Anschaffungskoste, Buchwert"
    '
    'AHK
    '
    Me.AHK.ErrorProvider = Me.ErrorProvider1
    Me.AHK.Location = New System.Drawing.Point(386, 16)
    Me.AHK.MaxValue = 1.7976931348623157E+308
    Me.AHK.MinValue = -1.7976931348623157E+308
    Me.AHK.Name = "AHK"
    Me.AHK.ReadOnly = True
    Me.AHK.Size = New System.Drawing.Size(78, 20)
    Me.AHK.TabIndex = 37
    Me.AHK.Text = ""
    Me.AHK.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'cur1
    '
    Me.cur1.BackColor = System.Drawing.Color.Transparent
    Me.cur1.Location = New System.Drawing.Point(470, 20)
    Me.cur1.Name = "cur1"
    Me.cur1.Size = New System.Drawing.Size(38, 14)
    Me.cur1.TabIndex = 40
    Me.cur1.Text = "EUR"
    '
    'FormInstrumente1
    '
    Me.FormInstrumente1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.FormInstrumente1.BackColor = System.Drawing.Color.Transparent
    Me.FormInstrumente1.Location = New System.Drawing.Point(8, 456)
    Me.FormInstrumente1.Name = "FormInstrumente1"
    Me.FormInstrumente1.Size = New System.Drawing.Size(784, 176)
    Me.FormInstrumente1.TabIndex = 42
    '
    'DateTimeBegin
    '
    Me.DateTimeBegin.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.DateTimeBegin.Location = New System.Drawing.Point(280, 16)
    Me.DateTimeBegin.Name = "DateTimeBegin"
    Me.DateTimeBegin.Size = New System.Drawing.Size(100, 20)
    Me.DateTimeBegin.TabIndex = 43
    Me.DateTimeBegin.Text = "Label5"
    '
    'FormAnlageGeneric
    '
    Me.AutoScroll = True
    Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.DateTimeBegin, Me.FormInstrumente1, Me.cur1, Me.AHK, Me.Label2, Me.GroupBox2, Me.GroupBox1, Me.DataGrid2, Me.Label4, Me.Label1, Me.Bezeichnung})
    Me.Name = "FormAnlageGeneric"
    Me.Size = New System.Drawing.Size(804, 632)
    CType(Me.DataGrid2, System.ComponentModel.ISupportInitialize).EndInit()
    Me.GroupBox1.ResumeLayout(False)
    Me.PanelInvestition.ResumeLayout(False)
    Me.GroupBox2.ResumeLayout(False)
    Me.PanelAbschreibung.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

End Class
