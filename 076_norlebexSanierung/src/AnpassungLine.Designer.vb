Partial Public Class AnpassungLine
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

    Public WithEvents CurrencyControl As System.Windows.Forms.Label
    Public WithEvents LabelControl As System.Windows.Forms.Label
    Friend WithEvents Erwartungswert As System.Windows.Forms.Label
    Friend WithEvents Risiko As System.Windows.Forms.Label
    Friend WithEvents InputControl As System.Windows.Forms.Label
    Public WithEvents MinProzent As System.Windows.Forms.Label
    Public WithEvents NormProzent As System.Windows.Forms.Label
    Public WithEvents MaxProzent As System.Windows.Forms.Label
    Public WithEvents Minimum As Evdavik.BaseCtrl.PercentBox
    Public WithEvents Normal As Evdavik.BaseCtrl.PercentBox
    Public WithEvents Maximum As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents SichereMassnahme As System.Windows.Forms.Label
    Public WithEvents CurrencyControl2 As System.Windows.Forms.Label
    Friend WithEvents Note As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AnpassungLine))
        Me.CurrencyControl = New System.Windows.Forms.Label
        Me.LabelControl = New System.Windows.Forms.Label
        Me.MinProzent = New System.Windows.Forms.Label
        Me.Minimum = New Evdavik.BaseCtrl.PercentBox
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.NormProzent = New System.Windows.Forms.Label
        Me.Normal = New Evdavik.BaseCtrl.PercentBox
        Me.MaxProzent = New System.Windows.Forms.Label
        Me.Maximum = New Evdavik.BaseCtrl.PercentBox
        Me.Erwartungswert = New System.Windows.Forms.Label
        Me.Risiko = New System.Windows.Forms.Label
        Me.InputControl = New System.Windows.Forms.Label
        Me.SichereMassnahme = New System.Windows.Forms.Label
        Me.CurrencyControl2 = New System.Windows.Forms.Label
        Me.Note = New System.Windows.Forms.Button
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CurrencyControl
        '
        Me.CurrencyControl.BackColor = System.Drawing.Color.Transparent
        Me.CurrencyControl.Location = New System.Drawing.Point(376, 0)
        Me.CurrencyControl.Name = "CurrencyControl"
        Me.CurrencyControl.Size = New System.Drawing.Size(28, 20)
        Me.CurrencyControl.TabIndex = 38
        Me.CurrencyControl.Text = "€"
        Me.CurrencyControl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelControl
        '
        Me.LabelControl.BackColor = System.Drawing.Color.Transparent
        Me.LabelControl.Location = New System.Drawing.Point(0, 0)
        Me.LabelControl.Name = "LabelControl"
        Me.LabelControl.Size = New System.Drawing.Size(276, 20)
        Me.LabelControl.TabIndex = 36
        Me.LabelControl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MinProzent
        '
        Me.MinProzent.BackColor = System.Drawing.Color.Transparent
        Me.MinProzent.Location = New System.Drawing.Point(588, 0)
        Me.MinProzent.Name = "MinProzent"
        Me.MinProzent.Size = New System.Drawing.Size(14, 20)
        Me.MinProzent.TabIndex = 40
        Me.MinProzent.Text = "%"
        Me.MinProzent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Minimum
        '
        Me.Minimum.ErrorProvider = Me.ErrorProvider1
        Me.Minimum.Location = New System.Drawing.Point(534, 0)
        Me.Minimum.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Minimum.MaxValue = 1.7976931348623157E+308
        Me.Minimum.MinValue = -1.7976931348623157E+308
        Me.Minimum.Name = "Minimum"
        Me.Minimum.Size = New System.Drawing.Size(50, 20)
        Me.Minimum.TabIndex = 39
        Me.Minimum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        Me.ErrorProvider1.DataMember = ""
        '
        'NormProzent
        '
        Me.NormProzent.BackColor = System.Drawing.Color.Transparent
        Me.NormProzent.Location = New System.Drawing.Point(666, 0)
        Me.NormProzent.Name = "NormProzent"
        Me.NormProzent.Size = New System.Drawing.Size(14, 20)
        Me.NormProzent.TabIndex = 42
        Me.NormProzent.Text = "%"
        Me.NormProzent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Normal
        '
        Me.Normal.ErrorProvider = Me.ErrorProvider1
        Me.Normal.Location = New System.Drawing.Point(612, 0)
        Me.Normal.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Normal.MaxValue = 1.7976931348623157E+308
        Me.Normal.MinValue = -1.7976931348623157E+308
        Me.Normal.Name = "Normal"
        Me.Normal.Size = New System.Drawing.Size(50, 20)
        Me.Normal.TabIndex = 41
        Me.Normal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'MaxProzent
        '
        Me.MaxProzent.BackColor = System.Drawing.Color.Transparent
        Me.MaxProzent.Location = New System.Drawing.Point(744, 0)
        Me.MaxProzent.Name = "MaxProzent"
        Me.MaxProzent.Size = New System.Drawing.Size(14, 20)
        Me.MaxProzent.TabIndex = 44
        Me.MaxProzent.Text = "%"
        Me.MaxProzent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Maximum
        '
        Me.Maximum.ErrorProvider = Me.ErrorProvider1
        Me.Maximum.Location = New System.Drawing.Point(690, 0)
        Me.Maximum.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Maximum.MaxValue = 1.7976931348623157E+308
        Me.Maximum.MinValue = -1.7976931348623157E+308
        Me.Maximum.Name = "Maximum"
        Me.Maximum.Size = New System.Drawing.Size(50, 20)
        Me.Maximum.TabIndex = 43
        Me.Maximum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Erwartungswert
        '
        Me.Erwartungswert.Location = New System.Drawing.Point(778, 0)
        Me.Erwartungswert.Name = "Erwartungswert"
        Me.Erwartungswert.Size = New System.Drawing.Size(60, 20)
        Me.Erwartungswert.TabIndex = 45
        Me.Erwartungswert.Text = "0"
        Me.Erwartungswert.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Risiko
        '
        Me.Risiko.Location = New System.Drawing.Point(844, 0)
        Me.Risiko.Name = "Risiko"
        Me.Risiko.Size = New System.Drawing.Size(60, 20)
        Me.Risiko.TabIndex = 46
        Me.Risiko.Text = "0"
        Me.Risiko.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'InputControl
        '
        Me.InputControl.Location = New System.Drawing.Point(274, 0)
        Me.InputControl.Name = "InputControl"
        Me.InputControl.Size = New System.Drawing.Size(100, 20)
        Me.InputControl.TabIndex = 47
        Me.InputControl.Text = "0"
        Me.InputControl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'SichereMassnahme
        '
        Me.SichereMassnahme.Location = New System.Drawing.Point(404, 0)
        Me.SichereMassnahme.Name = "SichereMassnahme"
        Me.SichereMassnahme.Size = New System.Drawing.Size(100, 20)
        Me.SichereMassnahme.TabIndex = 49
        Me.SichereMassnahme.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CurrencyControl2
        '
        Me.CurrencyControl2.BackColor = System.Drawing.Color.Transparent
        Me.CurrencyControl2.Location = New System.Drawing.Point(506, 0)
        Me.CurrencyControl2.Name = "CurrencyControl2"
        Me.CurrencyControl2.Size = New System.Drawing.Size(28, 20)
        Me.CurrencyControl2.TabIndex = 48
        Me.CurrencyControl2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Note
        '
        Me.Note.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Note.Image = CType(resources.GetObject("Note.Image"), System.Drawing.Image)
        Me.Note.Location = New System.Drawing.Point(514, 2)
        Me.Note.Name = "Note"
        Me.Note.Size = New System.Drawing.Size(16, 16)
        Me.Note.TabIndex = 50
        Me.Note.Text = "Button1"
        '
        'AnpassungLine
        '
        Me.Controls.Add(Me.Note)
        Me.Controls.Add(Me.SichereMassnahme)
        Me.Controls.Add(Me.CurrencyControl2)
        Me.Controls.Add(Me.InputControl)
        Me.Controls.Add(Me.Risiko)
        Me.Controls.Add(Me.Erwartungswert)
        Me.Controls.Add(Me.MaxProzent)
        Me.Controls.Add(Me.Maximum)
        Me.Controls.Add(Me.NormProzent)
        Me.Controls.Add(Me.Normal)
        Me.Controls.Add(Me.MinProzent)
        Me.Controls.Add(Me.Minimum)
        Me.Controls.Add(Me.CurrencyControl)
        Me.Controls.Add(Me.LabelControl)
        Me.Name = "AnpassungLine"
        Me.Size = New System.Drawing.Size(938, 20)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
