<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RisikobemessungPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.BoxRisikomass = New System.Windows.Forms.ComboBox
        Me.blockweise = New System.Windows.Forms.ComboBox
        Me.LabelRisikomass = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.cur = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Kaufpreis = New Evdavik.BaseCtrl.DoubleBox
        Me.Ergebnisbezug = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Risikobezug = New System.Windows.Forms.ComboBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.alpha1 = New Evdavik.BaseCtrl.DoubleBox
        Me.LR0 = New System.Windows.Forms.Label
        Me.R0 = New Evdavik.BaseCtrl.DoubleBox
        Me.mehrjaehrig = New System.Windows.Forms.RadioButton
        Me.einjaehrig = New System.Windows.Forms.RadioButton
        Me.KorrelationBox = New System.Windows.Forms.GroupBox
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.KorrelationBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        Me.ErrorProvider1.DataMember = ""
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.BoxRisikomass)
        Me.GroupBox2.Controls.Add(Me.blockweise)
        Me.GroupBox2.Controls.Add(Me.LabelRisikomass)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.cur)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Kaufpreis)
        Me.GroupBox2.Controls.Add(Me.Ergebnisbezug)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.Risikobezug)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.alpha1)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(360, 155)
        Me.GroupBox2.TabIndex = 40
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Risikomenge"
        '
        'BoxRisikomass
        '
        Me.BoxRisikomass.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BoxRisikomass.DisplayMember = "Label"
        Me.BoxRisikomass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BoxRisikomass.Location = New System.Drawing.Point(141, 123)
        Me.BoxRisikomass.Name = "BoxRisikomass"
        Me.BoxRisikomass.Size = New System.Drawing.Size(212, 21)
        Me.BoxRisikomass.TabIndex = 37
        Me.BoxRisikomass.ValueMember = "Item"
        '
        'blockweise
        '
        Me.blockweise.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.blockweise.DisplayMember = "Label"
        Me.blockweise.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.blockweise.Items.AddRange(New Object() {"gleitend", "blockweise"})
        Me.blockweise.Location = New System.Drawing.Point(141, 101)
        Me.blockweise.Name = "blockweise"
        Me.blockweise.Size = New System.Drawing.Size(212, 21)
        Me.blockweise.TabIndex = 36
        Me.blockweise.ValueMember = "Item"
        '
        'LabelRisikomass
        '
        Me.LabelRisikomass.AutoSize = True
        Me.LabelRisikomass.Location = New System.Drawing.Point(75, 127)
        Me.LabelRisikomass.Name = "LabelRisikomass"
        Me.LabelRisikomass.Size = New System.Drawing.Size(60, 13)
        Me.LabelRisikomass.TabIndex = 4
        Me.LabelRisikomass.Text = "Risikomass"
        Me.LabelRisikomass.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 105)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(125, 13)
        Me.Label6.TabIndex = 35
        Me.Label6.Text = "mehrjährige Risikomenge"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cur
        '
        Me.cur.Location = New System.Drawing.Point(227, 62)
        Me.cur.Name = "cur"
        Me.cur.Size = New System.Drawing.Size(100, 17)
        Me.cur.TabIndex = 34
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(17, 61)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(118, 13)
        Me.Label5.TabIndex = 32
        Me.Label5.Text = "realisierbarer Marktpreis"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Kaufpreis
        '
        Me.Kaufpreis.AllowNull = False
        Me.Kaufpreis.AutoErrorProvider = False
        Me.Kaufpreis.ErrorProvider = Me.ErrorProvider1
        Me.Kaufpreis.Location = New System.Drawing.Point(141, 57)
        Me.Kaufpreis.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Kaufpreis.MaxExclusive = False
        Me.Kaufpreis.MinExclusive = False
        Me.Kaufpreis.Name = "Kaufpreis"
        Me.Kaufpreis.Size = New System.Drawing.Size(82, 20)
        Me.Kaufpreis.TabIndex = 33
        Me.Kaufpreis.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Ergebnisbezug
        '
        Me.Ergebnisbezug.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ergebnisbezug.DisplayMember = "Label"
        Me.Ergebnisbezug.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Ergebnisbezug.Location = New System.Drawing.Point(141, 35)
        Me.Ergebnisbezug.Name = "Ergebnisbezug"
        Me.Ergebnisbezug.Size = New System.Drawing.Size(212, 21)
        Me.Ergebnisbezug.TabIndex = 31
        Me.Ergebnisbezug.ValueMember = "Item"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(51, 39)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 13)
        Me.Label4.TabIndex = 30
        Me.Label4.Text = "Ergebnisposition"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(63, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "Risikoposition"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Risikobezug
        '
        Me.Risikobezug.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Risikobezug.DisplayMember = "Label"
        Me.Risikobezug.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Risikobezug.Location = New System.Drawing.Point(141, 13)
        Me.Risikobezug.Name = "Risikobezug"
        Me.Risikobezug.Size = New System.Drawing.Size(212, 21)
        Me.Risikobezug.TabIndex = 24
        Me.Risikobezug.ValueMember = "Item"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(30, 83)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(105, 13)
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "Diversifikationsfaktor"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'alpha1
        '
        Me.alpha1.AllowNull = False
        Me.alpha1.AutoErrorProvider = False
        Me.alpha1.ErrorProvider = Me.ErrorProvider1
        Me.alpha1.Location = New System.Drawing.Point(141, 79)
        Me.alpha1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.alpha1.MaxExclusive = False
        Me.alpha1.MinExclusive = False
        Me.alpha1.Name = "alpha1"
        Me.alpha1.Size = New System.Drawing.Size(82, 20)
        Me.alpha1.TabIndex = 16
        Me.alpha1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LR0
        '
        Me.LR0.Location = New System.Drawing.Point(16, 18)
        Me.LR0.Name = "LR0"
        Me.LR0.Size = New System.Drawing.Size(112, 28)
        Me.LR0.TabIndex = 33
        Me.LR0.Text = "Autokorrelation der Risiken"
        Me.LR0.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'R0
        '
        Me.R0.AllowNull = False
        Me.R0.AutoErrorProvider = False
        Me.R0.ErrorProvider = Me.ErrorProvider1
        Me.R0.Location = New System.Drawing.Point(141, 22)
        Me.R0.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.R0.MaxExclusive = False
        Me.R0.MinExclusive = False
        Me.R0.Name = "R0"
        Me.R0.Size = New System.Drawing.Size(82, 20)
        Me.R0.TabIndex = 29
        Me.R0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'mehrjaehrig
        '
        Me.mehrjaehrig.Location = New System.Drawing.Point(249, 28)
        Me.mehrjaehrig.Name = "mehrjaehrig"
        Me.mehrjaehrig.Size = New System.Drawing.Size(104, 21)
        Me.mehrjaehrig.TabIndex = 23
        Me.mehrjaehrig.Text = "mehrjährig"
        '
        'einjaehrig
        '
        Me.einjaehrig.Location = New System.Drawing.Point(249, 10)
        Me.einjaehrig.Name = "einjaehrig"
        Me.einjaehrig.Size = New System.Drawing.Size(104, 21)
        Me.einjaehrig.TabIndex = 22
        Me.einjaehrig.Text = "einjährig"
        '
        'KorrelationBox
        '
        Me.KorrelationBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KorrelationBox.Controls.Add(Me.LR0)
        Me.KorrelationBox.Controls.Add(Me.R0)
        Me.KorrelationBox.Controls.Add(Me.einjaehrig)
        Me.KorrelationBox.Controls.Add(Me.mehrjaehrig)
        Me.KorrelationBox.Location = New System.Drawing.Point(8, 158)
        Me.KorrelationBox.Name = "KorrelationBox"
        Me.KorrelationBox.Size = New System.Drawing.Size(360, 57)
        Me.KorrelationBox.TabIndex = 41
        Me.KorrelationBox.TabStop = False
        Me.KorrelationBox.Text = "Korrelation"
        '
        'RisikobemessungPage
        '
        Me.AutoScroll = True
        Me.Controls.Add(Me.KorrelationBox)
        Me.Controls.Add(Me.GroupBox2)
        Me.Name = "RisikobemessungPage"
        Me.Size = New System.Drawing.Size(376, 225)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.KorrelationBox.ResumeLayout(False)
        Me.KorrelationBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents alpha1 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LabelRisikomass As System.Windows.Forms.Label
    Friend WithEvents R0 As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents Ergebnisbezug As System.Windows.Forms.ComboBox
    Friend WithEvents Risikobezug As System.Windows.Forms.ComboBox
    Friend WithEvents mehrjaehrig As System.Windows.Forms.RadioButton
    Friend WithEvents einjaehrig As System.Windows.Forms.RadioButton
    Friend WithEvents LR0 As System.Windows.Forms.Label
    Friend WithEvents KorrelationBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Kaufpreis As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents cur As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents blockweise As System.Windows.Forms.ComboBox
    Friend WithEvents BoxRisikomass As System.Windows.Forms.ComboBox

End Class
