<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormUWParameterSani
    Inherits Evdavik.BaseCtrl.BaseControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Simulation = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Dauer = New Evdavik.BaseCtrl.IntBox()
        Me.EKK = New Evdavik.BaseCtrl.PercentBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Fremdkapitalkosten = New System.Windows.Forms.RadioButton()
        Me.UsePensionskosten = New System.Windows.Forms.CheckBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.wachstumsrate2 = New Evdavik.BaseCtrl.PercentBox()
        Me.Fremdkapitalzins = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Steuersatz = New Evdavik.BaseCtrl.PercentBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Simulation.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Simulation
        '
        Me.Simulation.BackColor = System.Drawing.Color.Transparent
        Me.Simulation.Controls.Add(Me.TableLayoutPanel1)
        Me.Simulation.Location = New System.Drawing.Point(3, 3)
        Me.Simulation.Name = "Simulation"
        Me.Simulation.Size = New System.Drawing.Size(335, 179)
        Me.Simulation.TabIndex = 2
        Me.Simulation.TabStop = False
        Me.Simulation.Text = "Unternehmensbewertung"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.Label9, 3, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Dauer, 2, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.EKK, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label26, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Fremdkapitalkosten, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.UsePensionskosten, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label16, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.wachstumsrate2, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Fremdkapitalzins, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label42, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Steuersatz, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label44, 3, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label23, 3, 4)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(6, 19)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 7
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(322, 155)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'Label9
        '
        Me.Label9.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(286, 118)
        Me.Label9.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(33, 13)
        Me.Label9.TabIndex = 223
        Me.Label9.Text = "Jahre"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label3, 3)
        Me.Label3.Location = New System.Drawing.Point(131, 61)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label3.Name = "Label3"
        Me.TableLayoutPanel1.SetRowSpan(Me.Label3, 2)
        Me.Label3.Size = New System.Drawing.Size(115, 13)
        Me.Label3.TabIndex = 229
        Me.Label3.Text = "für WACC-Berechnung"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Dauer
        '
        Me.Dauer.ErrorProvider = Nothing
        Me.Dauer.Location = New System.Drawing.Point(233, 115)
        Me.Dauer.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Dauer.MaxValue = 2147483647
        Me.Dauer.MinValue = -2147483648
        Me.Dauer.Name = "Dauer"
        Me.Dauer.Size = New System.Drawing.Size(47, 20)
        Me.Dauer.TabIndex = 211
        Me.Dauer.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'EKK
        '
        Me.EKK.ErrorProvider = Nothing
        Me.EKK.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.EKK.Location = New System.Drawing.Point(233, 93)
        Me.EKK.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.EKK.MaxValue = 1.7976931348623157E+308R
        Me.EKK.MinValue = -1.7976931348623157E+308R
        Me.EKK.Name = "EKK"
        Me.EKK.Size = New System.Drawing.Size(47, 20)
        Me.EKK.TabIndex = 224
        Me.EKK.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label2.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label2, 2)
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(3, 4)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(148, 13)
        Me.Label2.TabIndex = 96
        Me.Label2.Text = "jährl. Wachstumsrate Phase 2"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label26
        '
        Me.Label26.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label26.AutoSize = True
        Me.Label26.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label26, 2)
        Me.Label26.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label26.Location = New System.Drawing.Point(3, 96)
        Me.Label26.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(97, 13)
        Me.Label26.TabIndex = 225
        Me.Label26.Text = "Eigenkapitalkosten"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Fremdkapitalkosten
        '
        Me.Fremdkapitalkosten.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Fremdkapitalkosten.AutoSize = True
        Me.Fremdkapitalkosten.BackColor = System.Drawing.Color.Transparent
        Me.Fremdkapitalkosten.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Fremdkapitalkosten.Location = New System.Drawing.Point(8, 69)
        Me.Fremdkapitalkosten.Margin = New System.Windows.Forms.Padding(8, 1, 3, 6)
        Me.Fremdkapitalkosten.Name = "Fremdkapitalkosten"
        Me.Fremdkapitalkosten.Size = New System.Drawing.Size(117, 17)
        Me.Fremdkapitalkosten.TabIndex = 228
        Me.Fremdkapitalkosten.Text = "Fremdkapitalkosten"
        Me.Fremdkapitalkosten.UseVisualStyleBackColor = False
        '
        'UsePensionskosten
        '
        Me.UsePensionskosten.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.UsePensionskosten.AutoSize = True
        Me.UsePensionskosten.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.SetColumnSpan(Me.UsePensionskosten, 4)
        Me.UsePensionskosten.ForeColor = System.Drawing.SystemColors.ControlText
        Me.UsePensionskosten.Location = New System.Drawing.Point(3, 137)
        Me.UsePensionskosten.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.UsePensionskosten.Name = "UsePensionskosten"
        Me.UsePensionskosten.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.UsePensionskosten.Size = New System.Drawing.Size(260, 17)
        Me.UsePensionskosten.TabIndex = 213
        Me.UsePensionskosten.Text = "Pensionsrückstellungskostensatz berücksichtigen"
        Me.UsePensionskosten.UseVisualStyleBackColor = False
        '
        'Label16
        '
        Me.Label16.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label16.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label16, 2)
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(3, 118)
        Me.Label16.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(184, 13)
        Me.Label16.TabIndex = 222
        Me.Label16.Text = "Planungsdauer für Eigenkapitalbedarf"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'wachstumsrate2
        '
        Me.wachstumsrate2.ErrorProvider = Nothing
        Me.wachstumsrate2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.wachstumsrate2.Location = New System.Drawing.Point(233, 1)
        Me.wachstumsrate2.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.wachstumsrate2.MaxValue = 1.7976931348623157E+308R
        Me.wachstumsrate2.MinValue = -1.7976931348623157E+308R
        Me.wachstumsrate2.Name = "wachstumsrate2"
        Me.wachstumsrate2.Size = New System.Drawing.Size(47, 20)
        Me.wachstumsrate2.TabIndex = 2
        Me.wachstumsrate2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Fremdkapitalzins
        '
        Me.Fremdkapitalzins.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Fremdkapitalzins.AutoSize = True
        Me.Fremdkapitalzins.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Fremdkapitalzins.Location = New System.Drawing.Point(8, 50)
        Me.Fremdkapitalzins.Margin = New System.Windows.Forms.Padding(8, 6, 3, 1)
        Me.Fremdkapitalzins.Name = "Fremdkapitalzins"
        Me.Fremdkapitalzins.Size = New System.Drawing.Size(103, 17)
        Me.Fremdkapitalzins.TabIndex = 227
        Me.Fremdkapitalzins.Text = "Fremdkapitalzins"
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(286, 4)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(15, 13)
        Me.Label1.TabIndex = 97
        Me.Label1.Text = "%"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label42
        '
        Me.Label42.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label42.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label42, 2)
        Me.Label42.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label42.Location = New System.Drawing.Point(3, 26)
        Me.Label42.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(57, 13)
        Me.Label42.TabIndex = 87
        Me.Label42.Text = "Steuersatz"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Steuersatz
        '
        Me.Steuersatz.ErrorProvider = Nothing
        Me.Steuersatz.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Steuersatz.Location = New System.Drawing.Point(233, 23)
        Me.Steuersatz.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Steuersatz.MaxValue = 1.7976931348623157E+308R
        Me.Steuersatz.MinValue = -1.7976931348623157E+308R
        Me.Steuersatz.Name = "Steuersatz"
        Me.Steuersatz.Size = New System.Drawing.Size(47, 20)
        Me.Steuersatz.TabIndex = 6
        Me.Steuersatz.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label44
        '
        Me.Label44.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label44.AutoSize = True
        Me.Label44.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label44.Location = New System.Drawing.Point(286, 26)
        Me.Label44.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(15, 13)
        Me.Label44.TabIndex = 89
        Me.Label44.Text = "%"
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label23
        '
        Me.Label23.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label23.AutoSize = True
        Me.Label23.BackColor = System.Drawing.Color.Transparent
        Me.Label23.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label23.Location = New System.Drawing.Point(286, 96)
        Me.Label23.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(15, 13)
        Me.Label23.TabIndex = 226
        Me.Label23.Text = "%"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FormUWParameterSani
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Simulation)
        Me.Name = "FormUWParameterSani"
        Me.Size = New System.Drawing.Size(342, 185)
        Me.Simulation.ResumeLayout(False)
        Me.Simulation.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Simulation As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Dauer As Evdavik.BaseCtrl.IntBox
    Friend WithEvents EKK As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Fremdkapitalkosten As System.Windows.Forms.RadioButton
    Friend WithEvents UsePensionskosten As System.Windows.Forms.CheckBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents wachstumsrate2 As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents Fremdkapitalzins As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Steuersatz As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label

End Class
