Partial Class UnternehmenswertPageSani
  Inherits System.Windows.Forms.UserControl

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

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.
  'Do not modify it using the code editor.
  Friend WithEvents Label5 As System.Windows.Forms.Label
  Friend WithEvents Label6 As System.Windows.Forms.Label
  Friend WithEvents S0b As Evdavik.BaseCtrl.PercentBox
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents S0 As Evdavik.BaseCtrl.PercentBox
  Friend WithEvents Unternehmenswert As System.Windows.Forms.GroupBox
  Friend WithEvents Label18 As System.Windows.Forms.Label
  Friend WithEvents Label39 As System.Windows.Forms.Label
  Friend WithEvents FKZinskorrektur As Evdavik.BaseCtrl.PercentBox
  Friend WithEvents Label19 As System.Windows.Forms.Label
  Friend WithEvents Label20 As System.Windows.Forms.Label
  Friend WithEvents Pensionskostensatz As Evdavik.BaseCtrl.PercentBox
  Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
    Me.Label5 = New System.Windows.Forms.Label()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.S0b = New Evdavik.BaseCtrl.PercentBox()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.S0 = New Evdavik.BaseCtrl.PercentBox()
    Me.Unternehmenswert = New System.Windows.Forms.GroupBox()
    Me.Label19 = New System.Windows.Forms.Label()
    Me.Label20 = New System.Windows.Forms.Label()
    Me.Pensionskostensatz = New Evdavik.BaseCtrl.PercentBox()
    Me.Label18 = New System.Windows.Forms.Label()
    Me.Label39 = New System.Windows.Forms.Label()
    Me.FKZinskorrektur = New Evdavik.BaseCtrl.PercentBox()
    CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.Unternehmenswert.SuspendLayout()
    Me.SuspendLayout()
    '
    'ErrorProvider1
    '
    Me.ErrorProvider1.ContainerControl = Me
    Me.ErrorProvider1.DataMember = ""
    '
    'Label5
    '
    Me.Label5.Location = New System.Drawing.Point(260, 68)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(16, 23)
    Me.Label5.TabIndex = 35
    Me.Label5.Text = "%"
    '
    'Label6
    '
    Me.Label6.Location = New System.Drawing.Point(2, 68)
    Me.Label6.Name = "Label6"
    Me.Label6.Size = New System.Drawing.Size(200, 23)
    Me.Label6.TabIndex = 34
    Me.Label6.Text = "S-0b (Gewichtung Steuersatz WACC)"
    '
    'S0b
    '
    Me.S0b.ErrorProvider = Me.ErrorProvider1
    Me.S0b.Location = New System.Drawing.Point(206, 70)
    Me.S0b.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
    Me.S0b.MaxValue = 1.7976931348623157E+308R
    Me.S0b.MinValue = -1.7976931348623157E+308R
    Me.S0b.Name = "S0b"
    Me.S0b.Size = New System.Drawing.Size(48, 20)
    Me.S0b.TabIndex = 27
    Me.S0b.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'Label3
    '
    Me.Label3.Location = New System.Drawing.Point(260, 44)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(16, 23)
    Me.Label3.TabIndex = 31
    Me.Label3.Text = "%"
    '
    'Label2
    '
    Me.Label2.Location = New System.Drawing.Point(2, 44)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(200, 24)
    Me.Label2.TabIndex = 28
    Me.Label2.Text = "S-0 (Gewichtung Steuersatz UW/FCF)"
    '
    'S0
    '
    Me.S0.ErrorProvider = Me.ErrorProvider1
    Me.S0.Location = New System.Drawing.Point(206, 46)
    Me.S0.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
    Me.S0.MaxValue = 1.7976931348623157E+308R
    Me.S0.MinValue = -1.7976931348623157E+308R
    Me.S0.Name = "S0"
    Me.S0.Size = New System.Drawing.Size(48, 20)
    Me.S0.TabIndex = 25
    Me.S0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'Unternehmenswert
    '
    Me.Unternehmenswert.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.Unternehmenswert.Controls.Add(Me.Label19)
    Me.Unternehmenswert.Controls.Add(Me.Label20)
    Me.Unternehmenswert.Controls.Add(Me.Pensionskostensatz)
    Me.Unternehmenswert.Controls.Add(Me.Label18)
    Me.Unternehmenswert.Controls.Add(Me.Label39)
    Me.Unternehmenswert.Controls.Add(Me.FKZinskorrektur)
    Me.Unternehmenswert.Controls.Add(Me.Label3)
    Me.Unternehmenswert.Controls.Add(Me.Label2)
    Me.Unternehmenswert.Controls.Add(Me.S0)
    Me.Unternehmenswert.Controls.Add(Me.Label5)
    Me.Unternehmenswert.Controls.Add(Me.Label6)
    Me.Unternehmenswert.Controls.Add(Me.S0b)
    Me.Unternehmenswert.Location = New System.Drawing.Point(8, 0)
    Me.Unternehmenswert.Name = "Unternehmenswert"
    Me.Unternehmenswert.Size = New System.Drawing.Size(280, 149)
    Me.Unternehmenswert.TabIndex = 37
    Me.Unternehmenswert.TabStop = False
    Me.Unternehmenswert.Text = "Parameter"
    '
    'Label19
    '
    Me.Label19.Location = New System.Drawing.Point(258, 120)
    Me.Label19.Name = "Label19"
    Me.Label19.Size = New System.Drawing.Size(16, 18)
    Me.Label19.TabIndex = 44
    Me.Label19.Text = "%"
    '
    'Label20
    '
    Me.Label20.Location = New System.Drawing.Point(2, 120)
    Me.Label20.Name = "Label20"
    Me.Label20.Size = New System.Drawing.Size(200, 18)
    Me.Label20.TabIndex = 43
    Me.Label20.Text = "Pensionsrückstellungskostensatz"
    '
    'Pensionskostensatz
    '
    Me.Pensionskostensatz.ErrorProvider = Me.ErrorProvider1
    Me.Pensionskostensatz.Location = New System.Drawing.Point(206, 120)
    Me.Pensionskostensatz.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
    Me.Pensionskostensatz.MaxValue = 1.7976931348623157E+308R
    Me.Pensionskostensatz.MinValue = -1.7976931348623157E+308R
    Me.Pensionskostensatz.Name = "Pensionskostensatz"
    Me.Pensionskostensatz.Size = New System.Drawing.Size(48, 20)
    Me.Pensionskostensatz.TabIndex = 42
    Me.Pensionskostensatz.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'Label18
    '
    Me.Label18.Location = New System.Drawing.Point(258, 96)
    Me.Label18.Name = "Label18"
    Me.Label18.Size = New System.Drawing.Size(16, 18)
    Me.Label18.TabIndex = 41
    Me.Label18.Text = "%"
    Me.Label18.Visible = False
    '
    'Label39
    '
    Me.Label39.Location = New System.Drawing.Point(2, 96)
    Me.Label39.Name = "Label39"
    Me.Label39.Size = New System.Drawing.Size(200, 18)
    Me.Label39.TabIndex = 40
    Me.Label39.Text = "Fremdkapitalzinskorrektur"
    Me.Label39.Visible = False
    '
    'FKZinskorrektur
    '
    Me.FKZinskorrektur.ErrorProvider = Me.ErrorProvider1
    Me.FKZinskorrektur.Location = New System.Drawing.Point(206, 96)
    Me.FKZinskorrektur.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
    Me.FKZinskorrektur.MaxValue = 1.7976931348623157E+308R
    Me.FKZinskorrektur.MinValue = -1.7976931348623157E+308R
    Me.FKZinskorrektur.Name = "FKZinskorrektur"
    Me.FKZinskorrektur.Size = New System.Drawing.Size(48, 20)
    Me.FKZinskorrektur.TabIndex = 39
    Me.FKZinskorrektur.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    Me.FKZinskorrektur.Visible = False
    '
    'UnternehmenswertPageSani
    '
    Me.AutoScroll = True
    Me.Controls.Add(Me.Unternehmenswert)
    Me.Name = "UnternehmenswertPageSani"
    Me.Size = New System.Drawing.Size(296, 158)
    CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.Unternehmenswert.ResumeLayout(False)
    Me.Unternehmenswert.PerformLayout()
    Me.ResumeLayout(False)

  End Sub

End Class
