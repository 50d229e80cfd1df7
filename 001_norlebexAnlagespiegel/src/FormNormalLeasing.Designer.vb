Partial Class FormNormalLeasing

#Region " Windows Form Designer generated code "

  Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label

    Friend WithEvents Bezeichnung As System.Windows.Forms.TextBox
    Friend WithEvents DateTimeBegin As System.Windows.Forms.DateTimePicker
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Bilanzposition As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Zinssatz As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents SummeBarwert As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
    Friend WithEvents LeasingDauer As norlebex.Divers.DurationControl
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Leasingrate As Evdavik.BaseCtrl.PercentBox

  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub


  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormNormalLeasing))
    Me.Bezeichnung = New System.Windows.Forms.TextBox
    Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider
    Me.Label1 = New System.Windows.Forms.Label
    Me.Label4 = New System.Windows.Forms.Label
    Me.DateTimeBegin = New System.Windows.Forms.DateTimePicker
    Me.ButtonDelete = New System.Windows.Forms.Button
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.Bilanzposition = New System.Windows.Forms.ComboBox
    Me.Label5 = New System.Windows.Forms.Label
    Me.Label13 = New System.Windows.Forms.Label
    Me.Zinssatz = New Evdavik.BaseCtrl.PercentBox
    Me.SummeBarwert = New System.Windows.Forms.Label
    Me.Label12 = New System.Windows.Forms.Label
    Me.Label3 = New System.Windows.Forms.Label
    Me.DataGrid1 = New System.Windows.Forms.DataGrid
    Me.Leasingrate = New Evdavik.BaseCtrl.PercentBox
    Me.LeasingDauer = New norlebex.Divers.DurationControl
    Me.Label7 = New System.Windows.Forms.Label
    Me.Label14 = New System.Windows.Forms.Label
    Me.Label15 = New System.Windows.Forms.Label
    CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'Bezeichnung
    '
    Me.Bezeichnung.Location = New System.Drawing.Point(4, 16)
    Me.Bezeichnung.Name = "Bezeichnung"
    Me.Bezeichnung.Size = New System.Drawing.Size(266, 20)
    Me.Bezeichnung.TabIndex = 1
    Me.Bezeichnung.Text = ""
    '
    'ErrorProvider1
    '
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
    Me.Label4.Size = New System.Drawing.Size(96, 14)
    Me.Label4.TabIndex = 7
    Me.Label4.Text = "Leasing-Beginn"
    '
    'DateTimeBegin
    '
    Me.DateTimeBegin.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
    Me.DateTimeBegin.Location = New System.Drawing.Point(280, 16)
    Me.DateTimeBegin.Name = "DateTimeBegin"
    Me.DateTimeBegin.Size = New System.Drawing.Size(84, 20)
    Me.DateTimeBegin.TabIndex = 4
    '
    'ButtonDelete
    '
    Me.ButtonDelete.Image = CType(resources.GetObject("ButtonDelete.Image"), System.Drawing.Bitmap)
    Me.ButtonDelete.Location = New System.Drawing.Point(8, 42)
    Me.ButtonDelete.Name = "ButtonDelete"
    Me.ButtonDelete.Size = New System.Drawing.Size(28, 26)
    Me.ButtonDelete.TabIndex = 29
    Me.ToolTip1.SetToolTip(Me.ButtonDelete, "Kredit löschen")
    '
    'Bilanzposition
    '
    Me.Bilanzposition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.Bilanzposition.Location = New System.Drawing.Point(48, 58)
    Me.Bilanzposition.Name = "Bilanzposition"
    Me.Bilanzposition.Size = New System.Drawing.Size(312, 21)
    Me.Bilanzposition.TabIndex = 31
    '
    'Label5
    '
    Me.Label5.BackColor = System.Drawing.Color.Transparent
    Me.Label5.Location = New System.Drawing.Point(54, 42)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(118, 12)
    Me.Label5.TabIndex = 33
    Me.Label5.Text = "Bilanzposition"
    '
    'Label13
    '
    Me.Label13.BackColor = System.Drawing.Color.Transparent
    Me.Label13.Location = New System.Drawing.Point(248, 160)
    Me.Label13.Name = "Label13"
    Me.Label13.Size = New System.Drawing.Size(36, 12)
    Me.Label13.TabIndex = 65
    Me.Label13.Text = "%"
    '
    'Zinssatz
    '
    Me.Zinssatz.ErrorProvider = Me.ErrorProvider1
    Me.Zinssatz.Location = New System.Drawing.Point(144, 160)
    Me.Zinssatz.MaxValue = 1.7976931348623157E+308
    Me.Zinssatz.MinValue = -1.7976931348623157E+308
    Me.Zinssatz.Name = "Zinssatz"
    Me.Zinssatz.TabIndex = 64
    Me.Zinssatz.Text = ""
    Me.Zinssatz.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'SummeBarwert
    '
    Me.SummeBarwert.BackColor = System.Drawing.Color.Transparent
    Me.SummeBarwert.Location = New System.Drawing.Point(480, 160)
    Me.SummeBarwert.Name = "SummeBarwert"
    Me.SummeBarwert.Size = New System.Drawing.Size(88, 16)
    Me.SummeBarwert.TabIndex = 63
    Me.SummeBarwert.Text = "Label13"
    '
    'Label12
    '
    Me.Label12.BackColor = System.Drawing.Color.Transparent
    Me.Label12.Location = New System.Drawing.Point(384, 160)
    Me.Label12.Name = "Label12"
    Me.Label12.Size = New System.Drawing.Size(92, 16)
    Me.Label12.TabIndex = 62
    Me.Label12.Text = "Summe Barwerte"
    '
    'Label3
    '
    Me.Label3.BackColor = System.Drawing.Color.Transparent
    Me.Label3.Location = New System.Drawing.Point(248, 88)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(52, 16)
    Me.Label3.TabIndex = 58
    Me.Label3.Text = "EUR"
    '
    'DataGrid1
    '
    Me.DataGrid1.CaptionVisible = False
    Me.DataGrid1.DataMember = ""
    Me.DataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText
    Me.DataGrid1.Location = New System.Drawing.Point(376, 8)
    Me.DataGrid1.Name = "DataGrid1"
    Me.DataGrid1.ReadOnly = True
    Me.DataGrid1.RowHeadersVisible = False
    Me.DataGrid1.Size = New System.Drawing.Size(288, 144)
    Me.DataGrid1.TabIndex = 57
    '
    'Leasingrate
    '
    Me.Leasingrate.ErrorProvider = Me.ErrorProvider1
    Me.Leasingrate.Location = New System.Drawing.Point(144, 88)
    Me.Leasingrate.MaxValue = 1.7976931348623157E+308
    Me.Leasingrate.MinValue = -1.7976931348623157E+308
    Me.Leasingrate.Name = "Leasingrate"
    Me.Leasingrate.TabIndex = 55
    Me.Leasingrate.Text = ""
    Me.Leasingrate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'LeasingDauer
    '
    Me.LeasingDauer.BackColor = System.Drawing.Color.Transparent
    Me.LeasingDauer.Location = New System.Drawing.Point(136, 112)
    Me.LeasingDauer.Name = "LeasingDauer"
    Me.LeasingDauer.Size = New System.Drawing.Size(220, 44)
    Me.LeasingDauer.TabIndex = 53
    '
    'Label7
    '
    Me.Label7.BackColor = System.Drawing.Color.Transparent
    Me.Label7.Location = New System.Drawing.Point(16, 160)
    Me.Label7.Name = "Label7"
    Me.Label7.Size = New System.Drawing.Size(112, 16)
    Me.Label7.TabIndex = 51
    Me.Label7.Text = "Zinssatz"
    '
    'Label14
    '
    Me.Label14.BackColor = System.Drawing.Color.Transparent
    Me.Label14.Location = New System.Drawing.Point(16, 112)
    Me.Label14.Name = "Label14"
    Me.Label14.Size = New System.Drawing.Size(88, 16)
    Me.Label14.TabIndex = 49
    Me.Label14.Text = "Leasing-Dauer"
    '
    'Label15
    '
    Me.Label15.BackColor = System.Drawing.Color.Transparent
    Me.Label15.Location = New System.Drawing.Point(16, 88)
    Me.Label15.Name = "Label15"
    Me.Label15.Size = New System.Drawing.Size(120, 16)
    Me.Label15.TabIndex = 48
    Me.Label15.Text = "Leasing-Rate pro Jahr"
    '
    'FormNormalLeasing
    '
    Me.AutoScroll = True
    Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label13, Me.Zinssatz, Me.SummeBarwert, Me.Label12, Me.Label3, Me.DataGrid1, Me.Leasingrate, Me.LeasingDauer, Me.Label7, Me.Label14, Me.Label15, Me.Label5, Me.Bilanzposition, Me.ButtonDelete, Me.DateTimeBegin, Me.Label4, Me.Label1, Me.Bezeichnung})
    Me.Name = "FormNormalLeasing"
    Me.Size = New System.Drawing.Size(672, 184)
    CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

#End Region

End Class
