Partial Class UnternehmenswertPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents CashLinie As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents S0b As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents S0 As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Unternehmenswert As System.Windows.Forms.GroupBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Zieleigenkapitalquote As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents FKZinskorrektur As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Pensionskostensatz As Evdavik.BaseCtrl.PercentBox

#Region "Windows Form Designer generated code"

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Label8 = New System.Windows.Forms.Label
        Me.CashLinie = New Evdavik.BaseCtrl.PercentBox
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.S0b = New Evdavik.BaseCtrl.PercentBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.S0 = New Evdavik.BaseCtrl.PercentBox
        Me.Unternehmenswert = New System.Windows.Forms.GroupBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Pensionskostensatz = New Evdavik.BaseCtrl.PercentBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label39 = New System.Windows.Forms.Label
        Me.FKZinskorrektur = New Evdavik.BaseCtrl.PercentBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Zieleigenkapitalquote = New Evdavik.BaseCtrl.PercentBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Unternehmenswert.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(4, 18)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(228, 16)
        Me.Label8.TabIndex = 36
        Me.Label8.Text = "Wachstum/Rendite-Verhältnis für Cash-Linie"
        '
        'CashLinie
        '
        Me.CashLinie.ErrorProvider = Me.ErrorProvider1
        Me.CashLinie.Location = New System.Drawing.Point(232, 16)
        Me.CashLinie.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.CashLinie.MaxValue = 1.7976931348623157E+308
        Me.CashLinie.MinValue = -1.7976931348623157E+308
        Me.CashLinie.Name = "CashLinie"
        Me.CashLinie.Size = New System.Drawing.Size(40, 20)
        Me.CashLinie.TabIndex = 29
        Me.CashLinie.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(264, 60)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 12)
        Me.Label5.TabIndex = 35
        Me.Label5.Text = "%"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(4, 60)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(200, 16)
        Me.Label6.TabIndex = 34
        Me.Label6.Text = "S-0b (Gewichtung Steuersatz WACC)"
        '
        'S0b
        '
        Me.S0b.ErrorProvider = Me.ErrorProvider1
        Me.S0b.Location = New System.Drawing.Point(212, 56)
        Me.S0b.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.S0b.MaxValue = 1.7976931348623157E+308
        Me.S0b.MinValue = -1.7976931348623157E+308
        Me.S0b.Name = "S0b"
        Me.S0b.Size = New System.Drawing.Size(48, 20)
        Me.S0b.TabIndex = 27
        Me.S0b.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(264, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(12, 12)
        Me.Label3.TabIndex = 31
        Me.Label3.Text = "%"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(4, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(200, 16)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "S-0 (Gewichtung Steuersatz UW/FCF)"
        '
        'S0
        '
        Me.S0.ErrorProvider = Me.ErrorProvider1
        Me.S0.Location = New System.Drawing.Point(212, 36)
        Me.S0.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.S0.MaxValue = 1.7976931348623157E+308
        Me.S0.MinValue = -1.7976931348623157E+308
        Me.S0.Name = "S0"
        Me.S0.Size = New System.Drawing.Size(48, 20)
        Me.S0.TabIndex = 25
        Me.S0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Unternehmenswert
        '
        Me.Unternehmenswert.Controls.Add(Me.Label19)
        Me.Unternehmenswert.Controls.Add(Me.Label20)
        Me.Unternehmenswert.Controls.Add(Me.Pensionskostensatz)
        Me.Unternehmenswert.Controls.Add(Me.Label18)
        Me.Unternehmenswert.Controls.Add(Me.Label39)
        Me.Unternehmenswert.Controls.Add(Me.FKZinskorrektur)
        Me.Unternehmenswert.Controls.Add(Me.Label16)
        Me.Unternehmenswert.Controls.Add(Me.Label17)
        Me.Unternehmenswert.Controls.Add(Me.Zieleigenkapitalquote)
        Me.Unternehmenswert.Controls.Add(Me.Label3)
        Me.Unternehmenswert.Controls.Add(Me.Label4)
        Me.Unternehmenswert.Controls.Add(Me.Label2)
        Me.Unternehmenswert.Controls.Add(Me.Label1)
        Me.Unternehmenswert.Controls.Add(Me.S0)
        Me.Unternehmenswert.Controls.Add(Me.Label5)
        Me.Unternehmenswert.Controls.Add(Me.Label6)
        Me.Unternehmenswert.Controls.Add(Me.S0b)
        Me.Unternehmenswert.Location = New System.Drawing.Point(4, 0)
        Me.Unternehmenswert.Name = "Unternehmenswert"
        Me.Unternehmenswert.Size = New System.Drawing.Size(284, 169)
        Me.Unternehmenswert.TabIndex = 37
        Me.Unternehmenswert.TabStop = False
        Me.Unternehmenswert.Text = "Parameter"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(264, 120)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(12, 12)
        Me.Label19.TabIndex = 44
        Me.Label19.Text = "%"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(4, 120)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(200, 16)
        Me.Label20.TabIndex = 43
        Me.Label20.Text = "Pensionsrückstellungskostensatz"
        '
        'Pensionskostensatz
        '
        Me.Pensionskostensatz.ErrorProvider = Me.ErrorProvider1
        Me.Pensionskostensatz.Location = New System.Drawing.Point(212, 116)
        Me.Pensionskostensatz.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Pensionskostensatz.MaxValue = 1.7976931348623157E+308
        Me.Pensionskostensatz.MinValue = -1.7976931348623157E+308
        Me.Pensionskostensatz.Name = "Pensionskostensatz"
        Me.Pensionskostensatz.Size = New System.Drawing.Size(48, 20)
        Me.Pensionskostensatz.TabIndex = 42
        Me.Pensionskostensatz.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(264, 100)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(12, 12)
        Me.Label18.TabIndex = 41
        Me.Label18.Text = "%"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label18.Visible = False
        '
        'Label39
        '
        Me.Label39.Location = New System.Drawing.Point(4, 100)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(200, 16)
        Me.Label39.TabIndex = 40
        Me.Label39.Text = "Fremdkapitalzinskorrektur"
        Me.Label39.Visible = False
        '
        'FKZinskorrektur
        '
        Me.FKZinskorrektur.ErrorProvider = Me.ErrorProvider1
        Me.FKZinskorrektur.Location = New System.Drawing.Point(212, 96)
        Me.FKZinskorrektur.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.FKZinskorrektur.MaxValue = 1.7976931348623157E+308
        Me.FKZinskorrektur.MinValue = -1.7976931348623157E+308
        Me.FKZinskorrektur.Name = "FKZinskorrektur"
        Me.FKZinskorrektur.Size = New System.Drawing.Size(48, 20)
        Me.FKZinskorrektur.TabIndex = 39
        Me.FKZinskorrektur.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.FKZinskorrektur.Visible = False
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(264, 80)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(12, 12)
        Me.Label16.TabIndex = 38
        Me.Label16.Text = "%"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(4, 80)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(200, 16)
        Me.Label17.TabIndex = 37
        Me.Label17.Text = "Zieleigenkapitalquote"
        '
        'Zieleigenkapitalquote
        '
        Me.Zieleigenkapitalquote.ErrorProvider = Me.ErrorProvider1
        Me.Zieleigenkapitalquote.Location = New System.Drawing.Point(212, 76)
        Me.Zieleigenkapitalquote.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Zieleigenkapitalquote.MaxValue = 1.7976931348623157E+308
        Me.Zieleigenkapitalquote.MinValue = -1.7976931348623157E+308
        Me.Zieleigenkapitalquote.Name = "Zieleigenkapitalquote"
        Me.Zieleigenkapitalquote.Size = New System.Drawing.Size(48, 20)
        Me.Zieleigenkapitalquote.TabIndex = 36
        Me.Zieleigenkapitalquote.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.CashLinie)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Location = New System.Drawing.Point(4, 170)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(284, 40)
        Me.GroupBox3.TabIndex = 38
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "FV / Marakon-Matrix"
        '
        'UnternehmenswertPage
        '
        Me.AutoScroll = True
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Unternehmenswert)
        Me.Name = "UnternehmenswertPage"
        Me.Size = New System.Drawing.Size(297, 217)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Unternehmenswert.ResumeLayout(False)
        Me.Unternehmenswert.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
End Class
