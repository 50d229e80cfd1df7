Partial Class UmsatzInput
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cur4 As System.Windows.Forms.Label
    Friend WithEvents cur3 As System.Windows.Forms.Label
    Friend WithEvents cur2 As System.Windows.Forms.Label
    Friend WithEvents cur1 As System.Windows.Forms.Label
    Friend WithEvents Fremdkapital As System.Windows.Forms.TextBox
    Friend WithEvents Eigenkapital As System.Windows.Forms.TextBox
    Friend WithEvents Umsatz As System.Windows.Forms.TextBox
    Friend WithEvents Fixkosten As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.cur4 = New System.Windows.Forms.Label
        Me.cur3 = New System.Windows.Forms.Label
        Me.cur2 = New System.Windows.Forms.Label
        Me.cur1 = New System.Windows.Forms.Label
        Me.Fremdkapital = New System.Windows.Forms.TextBox
        Me.Eigenkapital = New System.Windows.Forms.TextBox
        Me.Umsatz = New System.Windows.Forms.TextBox
        Me.Fixkosten = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label6, Me.Label5, Me.cur4, Me.cur3, Me.cur2, Me.cur1, Me.Fremdkapital, Me.Eigenkapital, Me.Umsatz, Me.Fixkosten, Me.Label4, Me.Label3, Me.Label2, Me.Label1})
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(448, 128)
        Me.GroupBox1.TabIndex = 14
        Me.GroupBox1.TabStop = False
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(264, 72)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(176, 40)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "Erforderlich für die Berechnung der Risikotragfähigkeit (Finanzstrukturrisiko)"
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.Location = New System.Drawing.Point(264, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(176, 40)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "Erforderlich für die Berechnung der Kostenflexibilität (Kostenstrukturisiko)"
        '
        'cur4
        '
        Me.cur4.BackColor = System.Drawing.Color.Transparent
        Me.cur4.Location = New System.Drawing.Point(232, 96)
        Me.cur4.Name = "cur4"
        Me.cur4.Size = New System.Drawing.Size(32, 23)
        Me.cur4.TabIndex = 23
        Me.cur4.Text = "€"
        '
        'cur3
        '
        Me.cur3.BackColor = System.Drawing.Color.Transparent
        Me.cur3.Location = New System.Drawing.Point(232, 72)
        Me.cur3.Name = "cur3"
        Me.cur3.Size = New System.Drawing.Size(32, 23)
        Me.cur3.TabIndex = 22
        Me.cur3.Text = "€"
        '
        'cur2
        '
        Me.cur2.BackColor = System.Drawing.Color.Transparent
        Me.cur2.Location = New System.Drawing.Point(232, 48)
        Me.cur2.Name = "cur2"
        Me.cur2.Size = New System.Drawing.Size(32, 23)
        Me.cur2.TabIndex = 21
        Me.cur2.Text = "€"
        '
        'cur1
        '
        Me.cur1.BackColor = System.Drawing.Color.Transparent
        Me.cur1.Location = New System.Drawing.Point(232, 24)
        Me.cur1.Name = "cur1"
        Me.cur1.Size = New System.Drawing.Size(32, 23)
        Me.cur1.TabIndex = 20
        Me.cur1.Text = "€"
        '
        'Fremdkapital
        '
        Me.Fremdkapital.Location = New System.Drawing.Point(128, 96)
        Me.Fremdkapital.Name = "Fremdkapital"
        Me.Fremdkapital.TabIndex = 19
        Me.Fremdkapital.Text = ""
        Me.Fremdkapital.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Eigenkapital
        '
        Me.Eigenkapital.Location = New System.Drawing.Point(128, 72)
        Me.Eigenkapital.Name = "Eigenkapital"
        Me.Eigenkapital.TabIndex = 18
        Me.Eigenkapital.Text = ""
        Me.Eigenkapital.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Umsatz
        '
        Me.Umsatz.Location = New System.Drawing.Point(128, 48)
        Me.Umsatz.Name = "Umsatz"
        Me.Umsatz.TabIndex = 17
        Me.Umsatz.Text = ""
        Me.Umsatz.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Fixkosten
        '
        Me.Fixkosten.Location = New System.Drawing.Point(128, 24)
        Me.Fixkosten.Name = "Fixkosten"
        Me.Fixkosten.TabIndex = 16
        Me.Fixkosten.Text = ""
        Me.Fixkosten.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(8, 96)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(128, 23)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "gesamtes Fremdkapital"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(8, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(120, 23)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "gesamtes Eigenkapital"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(8, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(120, 23)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Umsatz"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(120, 23)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "alle Fixkosten"
        '
        'UmsatzInput
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox1})
        Me.Name = "UmsatzInput"
        Me.Size = New System.Drawing.Size(450, 130)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
