Partial Class FormLeasing
	Inherits System.Windows.Forms.UserControl

#Region " Vom Windows Form Designer generierter Code "

	'UserControl überschreibt den Löschvorgang zum Bereinigen der Komponentenliste.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Wird vom Windows Form-Designer benötigt.
	Private components As System.ComponentModel.IContainer

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Sie kann mit dem Windows Form-Designer modifiziert werden.  
	'Die Verwendung des Code-Editors zum Bearbeiten ist nicht zulässig.
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents Label8 As System.Windows.Forms.Label
	Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
	Friend WithEvents Label9 As System.Windows.Forms.Label
	Friend WithEvents Label10 As System.Windows.Forms.Label
	Friend WithEvents Label11 As System.Windows.Forms.Label
	Friend WithEvents Bezeichnung As System.Windows.Forms.TextBox
	Friend WithEvents LeasingAnteil As Evdavik.BaseCtrl.PercentBox
	Friend WithEvents LeasingBeginn As System.Windows.Forms.DateTimePicker
	Friend WithEvents LeasingDauer As norlebex.Divers.DurationControl
	Friend WithEvents NutzungsDauer As norlebex.Divers.DurationControl
	Friend WithEvents Verkehrswert As Evdavik.BaseCtrl.PercentBox
	Friend WithEvents Restwert As Evdavik.BaseCtrl.PercentBox
	Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
	Friend WithEvents ButtonDelete As System.Windows.Forms.Button
	Friend WithEvents Label12 As System.Windows.Forms.Label
	Friend WithEvents SummeBarwert As System.Windows.Forms.Label
	Friend WithEvents Label13 As System.Windows.Forms.Label
	Friend WithEvents Zinssatz As Evdavik.BaseCtrl.PercentBox
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormLeasing))
		Me.Label1 = New System.Windows.Forms.Label
		Me.Bezeichnung = New System.Windows.Forms.TextBox
		Me.LeasingAnteil = New Evdavik.BaseCtrl.PercentBox
		Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider
		Me.Label2 = New System.Windows.Forms.Label
		Me.Label3 = New System.Windows.Forms.Label
		Me.LeasingBeginn = New System.Windows.Forms.DateTimePicker
		Me.Label4 = New System.Windows.Forms.Label
		Me.Label5 = New System.Windows.Forms.Label
		Me.Label6 = New System.Windows.Forms.Label
		Me.Label7 = New System.Windows.Forms.Label
		Me.Label8 = New System.Windows.Forms.Label
		Me.LeasingDauer = New norlebex.Divers.DurationControl
		Me.NutzungsDauer = New norlebex.Divers.DurationControl
		Me.Verkehrswert = New Evdavik.BaseCtrl.PercentBox
		Me.Restwert = New Evdavik.BaseCtrl.PercentBox
		Me.DataGrid1 = New System.Windows.Forms.DataGrid
		Me.Label9 = New System.Windows.Forms.Label
		Me.Label10 = New System.Windows.Forms.Label
		Me.Label11 = New System.Windows.Forms.Label
		Me.ButtonDelete = New System.Windows.Forms.Button
		Me.Label12 = New System.Windows.Forms.Label
		Me.SummeBarwert = New System.Windows.Forms.Label
		Me.Label13 = New System.Windows.Forms.Label
		Me.Zinssatz = New Evdavik.BaseCtrl.PercentBox
		CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(8, 4)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(100, 16)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "Bezeichnung"
		'
		'Bezeichnung
		'
		Me.Bezeichnung.Location = New System.Drawing.Point(188, 4)
		Me.Bezeichnung.Name = "Bezeichnung"
		Me.Bezeichnung.TabIndex = 1
		Me.Bezeichnung.Text = ""
		'
		'LeasingAnteil
		'
		Me.LeasingAnteil.ErrorProvider = Me.ErrorProvider1
		Me.LeasingAnteil.Location = New System.Drawing.Point(188, 24)
		Me.LeasingAnteil.MaxValue = 1.7976931348623157E+308
		Me.LeasingAnteil.MinValue = -1.7976931348623157E+308
		Me.LeasingAnteil.Name = "LeasingAnteil"
		Me.LeasingAnteil.TabIndex = 3
		Me.LeasingAnteil.Text = ""
		Me.LeasingAnteil.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'ErrorProvider1
		'
		Me.ErrorProvider1.DataMember = Nothing
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(8, 24)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(100, 16)
		Me.Label2.TabIndex = 2
		Me.Label2.Text = "Leasing-Anteil"
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(8, 48)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(100, 16)
		Me.Label3.TabIndex = 4
		Me.Label3.Text = "Leasing-Beginn"
		'
		'LeasingBeginn
		'
		Me.LeasingBeginn.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
		Me.LeasingBeginn.Location = New System.Drawing.Point(188, 44)
		Me.LeasingBeginn.Name = "LeasingBeginn"
		Me.LeasingBeginn.Size = New System.Drawing.Size(100, 20)
		Me.LeasingBeginn.TabIndex = 5
		'
		'Label4
		'
		Me.Label4.Location = New System.Drawing.Point(8, 92)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(136, 16)
		Me.Label4.TabIndex = 7
		Me.Label4.Text = "Leasing-Dauer"
		'
		'Label5
		'
		Me.Label5.Location = New System.Drawing.Point(8, 68)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(172, 16)
		Me.Label5.TabIndex = 6
		Me.Label5.Text = "Verkehrswert bei Leasing-Beginn"
		'
		'Label6
		'
		Me.Label6.Location = New System.Drawing.Point(8, 136)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(156, 16)
		Me.Label6.TabIndex = 8
		Me.Label6.Text = "Betriebsgewöhnliche Nutzung"
		'
		'Label7
		'
		Me.Label7.Location = New System.Drawing.Point(8, 176)
		Me.Label7.Name = "Label7"
		Me.Label7.Size = New System.Drawing.Size(136, 16)
		Me.Label7.TabIndex = 9
		Me.Label7.Text = "Zinssatz"
		'
		'Label8
		'
		Me.Label8.Location = New System.Drawing.Point(8, 220)
		Me.Label8.Name = "Label8"
		Me.Label8.Size = New System.Drawing.Size(136, 16)
		Me.Label8.TabIndex = 10
		Me.Label8.Text = "Restwert"
		'
		'LeasingDauer
		'
		Me.LeasingDauer.BackColor = System.Drawing.Color.Transparent
		Me.LeasingDauer.Location = New System.Drawing.Point(188, 88)
		Me.LeasingDauer.Name = "LeasingDauer"
		Me.LeasingDauer.Size = New System.Drawing.Size(220, 44)
		Me.LeasingDauer.TabIndex = 11
		'
		'NutzungsDauer
		'
		Me.NutzungsDauer.BackColor = System.Drawing.Color.Transparent
		Me.NutzungsDauer.Location = New System.Drawing.Point(188, 132)
		Me.NutzungsDauer.Name = "NutzungsDauer"
		Me.NutzungsDauer.Size = New System.Drawing.Size(220, 44)
		Me.NutzungsDauer.TabIndex = 12
		'
		'Verkehrswert
		'
		Me.Verkehrswert.ErrorProvider = Me.ErrorProvider1
		Me.Verkehrswert.Location = New System.Drawing.Point(188, 64)
		Me.Verkehrswert.MaxValue = 1.7976931348623157E+308
		Me.Verkehrswert.MinValue = -1.7976931348623157E+308
		Me.Verkehrswert.Name = "Verkehrswert"
		Me.Verkehrswert.TabIndex = 14
		Me.Verkehrswert.Text = ""
		Me.Verkehrswert.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'Restwert
		'
		Me.Restwert.ErrorProvider = Me.ErrorProvider1
		Me.Restwert.Location = New System.Drawing.Point(188, 216)
		Me.Restwert.MaxValue = 1.7976931348623157E+308
		Me.Restwert.MinValue = -1.7976931348623157E+308
		Me.Restwert.Name = "Restwert"
		Me.Restwert.TabIndex = 15
		Me.Restwert.Text = ""
		Me.Restwert.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'DataGrid1
		'
		Me.DataGrid1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.DataGrid1.CaptionVisible = False
		Me.DataGrid1.DataMember = ""
		Me.DataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText
		Me.DataGrid1.Location = New System.Drawing.Point(440, 4)
		Me.DataGrid1.Name = "DataGrid1"
		Me.DataGrid1.Size = New System.Drawing.Size(180, 212)
		Me.DataGrid1.TabIndex = 16
		'
		'Label9
		'
		Me.Label9.Location = New System.Drawing.Point(292, 68)
		Me.Label9.Name = "Label9"
		Me.Label9.Size = New System.Drawing.Size(52, 16)
		Me.Label9.TabIndex = 17
		Me.Label9.Text = "EUR"
		'
		'Label10
		'
		Me.Label10.Location = New System.Drawing.Point(292, 220)
		Me.Label10.Name = "Label10"
		Me.Label10.Size = New System.Drawing.Size(36, 16)
		Me.Label10.TabIndex = 18
		Me.Label10.Text = "EUR"
		'
		'Label11
		'
		Me.Label11.Location = New System.Drawing.Point(292, 28)
		Me.Label11.Name = "Label11"
		Me.Label11.Size = New System.Drawing.Size(36, 12)
		Me.Label11.TabIndex = 19
		Me.Label11.Text = "%"
		'
		'ButtonDelete
		'
		Me.ButtonDelete.Image = CType(resources.GetObject("ButtonDelete.Image"), System.Drawing.Image)
		Me.ButtonDelete.Location = New System.Drawing.Point(404, 8)
		Me.ButtonDelete.Name = "ButtonDelete"
		Me.ButtonDelete.Size = New System.Drawing.Size(28, 26)
		Me.ButtonDelete.TabIndex = 31
		'
		'Label12
		'
		Me.Label12.Location = New System.Drawing.Point(440, 220)
		Me.Label12.Name = "Label12"
		Me.Label12.Size = New System.Drawing.Size(92, 16)
		Me.Label12.TabIndex = 32
		Me.Label12.Text = "Summe Barwerte"
		'
		'SummeBarwert
		'
		Me.SummeBarwert.Location = New System.Drawing.Point(528, 220)
		Me.SummeBarwert.Name = "SummeBarwert"
		Me.SummeBarwert.Size = New System.Drawing.Size(88, 23)
		Me.SummeBarwert.TabIndex = 33
		Me.SummeBarwert.Text = "Label13"
		'
		'Label13
		'
		Me.Label13.Location = New System.Drawing.Point(292, 180)
		Me.Label13.Name = "Label13"
		Me.Label13.Size = New System.Drawing.Size(36, 12)
		Me.Label13.TabIndex = 35
		Me.Label13.Text = "%"
		'
		'Zinssatz
		'
		Me.Zinssatz.ErrorProvider = Me.ErrorProvider1
		Me.Zinssatz.Location = New System.Drawing.Point(188, 176)
		Me.Zinssatz.MaxValue = 1.7976931348623157E+308
		Me.Zinssatz.MinValue = -1.7976931348623157E+308
		Me.Zinssatz.Name = "Zinssatz"
		Me.Zinssatz.TabIndex = 34
		Me.Zinssatz.Text = ""
		Me.Zinssatz.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'FormLeasing
		'
		Me.BackColor = System.Drawing.Color.LightSteelBlue
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label13, Me.Zinssatz, Me.SummeBarwert, Me.Label12, Me.ButtonDelete, Me.Label11, Me.Label10, Me.Label9, Me.DataGrid1, Me.Restwert, Me.Verkehrswert, Me.NutzungsDauer, Me.LeasingDauer, Me.Label8, Me.Label7, Me.Label6, Me.Label4, Me.Label5, Me.LeasingBeginn, Me.Label3, Me.LeasingAnteil, Me.Label2, Me.Bezeichnung, Me.Label1})
		Me.Name = "FormLeasing"
		Me.Size = New System.Drawing.Size(624, 240)
		CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

#End Region

End Class
