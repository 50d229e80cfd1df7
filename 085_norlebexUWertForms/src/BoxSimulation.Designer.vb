<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BoxSimulation
    Inherits System.Windows.Forms.UserControl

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
        Me.PoD = New System.Windows.Forms.Label()
        Me.Niveau = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.RMarktportfolio = New Evdavik.BaseCtrl.PercentBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.RLZ = New Evdavik.BaseCtrl.PercentBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.DevMR = New Evdavik.BaseCtrl.PercentBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        Me.Simulation.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Simulation
        '
        Me.Simulation.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Simulation.BackColor = System.Drawing.Color.Transparent
        Me.Simulation.Controls.Add(Me.TableLayoutPanel1)
        Me.Simulation.Location = New System.Drawing.Point(0, 0)
        Me.Simulation.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Simulation.Name = "Simulation"
        Me.Simulation.Padding = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Simulation.Size = New System.Drawing.Size(570, 319)
        Me.Simulation.TabIndex = 2
        Me.Simulation.TabStop = False
        Me.Simulation.Text = "Simulation"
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
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.PoD, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Niveau, 2, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label18, 3, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.RMarktportfolio, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label15, 3, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.RLZ, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label19, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label10, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label9, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.DevMR, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label11, 3, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DateTimePicker1, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(6, 35)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 6
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(552, 224)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'PoD
        '
        Me.PoD.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PoD.AutoSize = True
        Me.PoD.Location = New System.Drawing.Point(312, 189)
        Me.PoD.Margin = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.PoD.Name = "PoD"
        Me.PoD.Size = New System.Drawing.Size(54, 33)
        Me.PoD.TabIndex = 186
        Me.PoD.Text = "AAA"
        Me.PoD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Niveau
        '
        Me.Niveau.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.SetColumnSpan(Me.Niveau, 2)
        Me.Niveau.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Niveau.Items.AddRange(New Object() {"90%", "95%", "97.5%", "99%", "99.5%", "99.8%"})
        Me.Niveau.Location = New System.Drawing.Point(378, 189)
        Me.Niveau.Margin = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Niveau.Name = "Niveau"
        Me.Niveau.Size = New System.Drawing.Size(168, 33)
        Me.Niveau.TabIndex = 185
        '
        'Label18
        '
        Me.Label18.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(480, 100)
        Me.Label18.Margin = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(31, 50)
        Me.Label18.TabIndex = 180
        Me.Label18.Text = "%"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RMarktportfolio
        '
        Me.RMarktportfolio.AutoErrorProvider = False
        Me.RMarktportfolio.ErrorProvider = Nothing
        Me.RMarktportfolio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.RMarktportfolio.Location = New System.Drawing.Point(378, 100)
        Me.RMarktportfolio.Margin = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.RMarktportfolio.MaxExclusive = False
        Me.RMarktportfolio.MinExclusive = False
        Me.RMarktportfolio.Name = "RMarktportfolio"
        Me.RMarktportfolio.Size = New System.Drawing.Size(90, 31)
        Me.RMarktportfolio.TabIndex = 10
        Me.RMarktportfolio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label15
        '
        Me.Label15.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(480, 65)
        Me.Label15.Margin = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(31, 31)
        Me.Label15.TabIndex = 177
        Me.Label15.Text = "%"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 189)
        Me.Label8.Margin = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(182, 33)
        Me.Label8.TabIndex = 184
        Me.Label8.Text = "Konfidenz-Niveau"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RLZ
        '
        Me.RLZ.AutoErrorProvider = False
        Me.RLZ.ErrorProvider = Nothing
        Me.RLZ.Location = New System.Drawing.Point(378, 65)
        Me.RLZ.Margin = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.RLZ.MaxExclusive = False
        Me.RLZ.MinExclusive = False
        Me.RLZ.Name = "RLZ"
        Me.RLZ.Size = New System.Drawing.Size(90, 31)
        Me.RLZ.TabIndex = 9
        Me.RLZ.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label19
        '
        Me.Label19.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label19.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label19, 2)
        Me.Label19.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label19.Location = New System.Drawing.Point(6, 100)
        Me.Label19.Margin = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(229, 50)
        Me.Label19.TabIndex = 179
        Me.Label19.Text = "Rendite Marktportfolio (Eigenkapital)"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label10.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label10, 2)
        Me.Label10.Location = New System.Drawing.Point(6, 65)
        Me.Label10.Margin = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(197, 31)
        Me.Label10.TabIndex = 175
        Me.Label10.Text = "risikoloser Zinssatz"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label9, 2)
        Me.Label9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label9.Location = New System.Drawing.Point(6, 154)
        Me.Label9.Margin = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(351, 31)
        Me.Label9.TabIndex = 190
        Me.Label9.Text = "Standardabweichung Marktportfolio"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DevMR
        '
        Me.DevMR.AutoErrorProvider = False
        Me.DevMR.ErrorProvider = Nothing
        Me.DevMR.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.DevMR.Location = New System.Drawing.Point(378, 154)
        Me.DevMR.Margin = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.DevMR.MaxExclusive = False
        Me.DevMR.MinExclusive = False
        Me.DevMR.Name = "DevMR"
        Me.DevMR.Size = New System.Drawing.Size(90, 31)
        Me.DevMR.TabIndex = 191
        Me.DevMR.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(480, 154)
        Me.Label11.Margin = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(31, 31)
        Me.Label11.TabIndex = 192
        Me.Label11.Text = "%"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 9)
        Me.Label1.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 25)
        Me.Label1.TabIndex = 193
        Me.Label1.Text = "Stichtag"
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TableLayoutPanel1.SetColumnSpan(Me.DateTimePicker1, 3)
        Me.DateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker1.Location = New System.Drawing.Point(200, 6)
        Me.DateTimePicker1.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(160, 31)
        Me.DateTimePicker1.TabIndex = 194
        '
        'BoxSimulation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 25.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Simulation)
        Me.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
        Me.Name = "BoxSimulation"
        Me.Size = New System.Drawing.Size(576, 325)
        Me.Simulation.ResumeLayout(False)
        Me.Simulation.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Simulation As System.Windows.Forms.GroupBox
    Friend WithEvents PoD As System.Windows.Forms.Label
    Friend WithEvents Niveau As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents RMarktportfolio As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents RLZ As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents DevMR As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker

End Class
