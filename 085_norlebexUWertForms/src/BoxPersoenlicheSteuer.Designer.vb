<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BoxPersoenlicheSteuer
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.PslSteuer = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.LblZeit = New System.Windows.Forms.Label()
        Me.BoxPslSteuer = New Evdavik.BaseCtrl.PercentBox()
        Me.LablDiskontFakt = New System.Windows.Forms.Label()
        Me.LblMethode = New System.Windows.Forms.Label()
        Me.BoxVerkaufsart = New System.Windows.Forms.ComboBox()
        Me.LblVerkaufsSteuer = New System.Windows.Forms.Label()
        Me.BoxVerkaufsSteuer = New Evdavik.BaseCtrl.PercentBox()
        Me.BoxUntAnteil = New Evdavik.BaseCtrl.PercentBox()
        Me.BoxEnabled = New System.Windows.Forms.CheckBox()
        Me.PslSteuer.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PslSteuer
        '
        Me.PslSteuer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PslSteuer.Controls.Add(Me.TableLayoutPanel1)
        Me.PslSteuer.Location = New System.Drawing.Point(3, 3)
        Me.PslSteuer.Name = "PslSteuer"
        Me.PslSteuer.Size = New System.Drawing.Size(419, 142)
        Me.PslSteuer.TabIndex = 0
        Me.PslSteuer.TabStop = False
        Me.PslSteuer.Text = "Persönliche Steuer"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.LblZeit, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.BoxPslSteuer, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.LablDiskontFakt, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.LblMethode, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.BoxVerkaufsart, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.LblVerkaufsSteuer, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.BoxVerkaufsSteuer, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.BoxUntAnteil, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.BoxEnabled, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(6, 19)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(352, 116)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'LblZeit
        '
        Me.LblZeit.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LblZeit.AutoSize = True
        Me.LblZeit.Location = New System.Drawing.Point(3, 98)
        Me.LblZeit.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.LblZeit.Name = "LblZeit"
        Me.LblZeit.Size = New System.Drawing.Size(112, 13)
        Me.LblZeit.TabIndex = 11
        Me.LblZeit.Text = "Unternehmensanteil %"
        Me.LblZeit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BoxPslSteuer
        '
        Me.BoxPslSteuer.EmptyStringValue = Double.NaN
        Me.BoxPslSteuer.ErrorProvider = Nothing
        Me.BoxPslSteuer.Location = New System.Drawing.Point(141, 51)
        Me.BoxPslSteuer.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.BoxPslSteuer.MaxExclusive = False
        Me.BoxPslSteuer.MaxValue = Double.MaxValue
        Me.BoxPslSteuer.MinExclusive = False
        Me.BoxPslSteuer.MinValue = 0R
        Me.BoxPslSteuer.Name = "BoxPslSteuer"
        Me.BoxPslSteuer.Size = New System.Drawing.Size(103, 20)
        Me.BoxPslSteuer.TabIndex = 8
        Me.BoxPslSteuer.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LablDiskontFakt
        '
        Me.LablDiskontFakt.AutoSize = True
        Me.LablDiskontFakt.Location = New System.Drawing.Point(3, 50)
        Me.LablDiskontFakt.Name = "LablDiskontFakt"
        Me.LablDiskontFakt.Size = New System.Drawing.Size(132, 13)
        Me.LablDiskontFakt.TabIndex = 7
        Me.LablDiskontFakt.Text = "Persönlicher Steuersatz: %"
        '
        'LblMethode
        '
        Me.LblMethode.AutoSize = True
        Me.LblMethode.Location = New System.Drawing.Point(3, 23)
        Me.LblMethode.Name = "LblMethode"
        Me.LblMethode.Size = New System.Drawing.Size(61, 13)
        Me.LblMethode.TabIndex = 4
        Me.LblMethode.Text = "Verkaufsart"
        '
        'BoxVerkaufsart
        '
        Me.BoxVerkaufsart.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BoxVerkaufsart.FormattingEnabled = True
        Me.BoxVerkaufsart.Location = New System.Drawing.Point(141, 26)
        Me.BoxVerkaufsart.Name = "BoxVerkaufsart"
        Me.BoxVerkaufsart.Size = New System.Drawing.Size(208, 21)
        Me.BoxVerkaufsart.TabIndex = 5
        '
        'LblVerkaufsSteuer
        '
        Me.LblVerkaufsSteuer.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LblVerkaufsSteuer.AutoSize = True
        Me.LblVerkaufsSteuer.Location = New System.Drawing.Point(3, 76)
        Me.LblVerkaufsSteuer.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.LblVerkaufsSteuer.Name = "LblVerkaufsSteuer"
        Me.LblVerkaufsSteuer.Size = New System.Drawing.Size(108, 13)
        Me.LblVerkaufsSteuer.TabIndex = 10
        Me.LblVerkaufsSteuer.Text = "Verkaufssteuersatz %"
        Me.LblVerkaufsSteuer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BoxVerkaufsSteuer
        '
        Me.BoxVerkaufsSteuer.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.BoxVerkaufsSteuer.EmptyStringValue = Double.NaN
        Me.BoxVerkaufsSteuer.ErrorProvider = Nothing
        Me.BoxVerkaufsSteuer.Location = New System.Drawing.Point(141, 73)
        Me.BoxVerkaufsSteuer.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.BoxVerkaufsSteuer.MaxExclusive = False
        Me.BoxVerkaufsSteuer.MaxValue = Double.MaxValue
        Me.BoxVerkaufsSteuer.MinExclusive = False
        Me.BoxVerkaufsSteuer.MinValue = Double.MinValue
        Me.BoxVerkaufsSteuer.Name = "BoxVerkaufsSteuer"
        Me.BoxVerkaufsSteuer.Size = New System.Drawing.Size(76, 20)
        Me.BoxVerkaufsSteuer.TabIndex = 12
        Me.BoxVerkaufsSteuer.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'BoxUntAnteil
        '
        Me.BoxUntAnteil.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.BoxUntAnteil.EmptyStringValue = Double.NaN
        Me.BoxUntAnteil.ErrorProvider = Nothing
        Me.BoxUntAnteil.Location = New System.Drawing.Point(141, 95)
        Me.BoxUntAnteil.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.BoxUntAnteil.MaxExclusive = False
        Me.BoxUntAnteil.MaxValue = Double.MaxValue
        Me.BoxUntAnteil.MinExclusive = False
        Me.BoxUntAnteil.MinValue = Double.MinValue
        Me.BoxUntAnteil.Name = "BoxUntAnteil"
        Me.BoxUntAnteil.Size = New System.Drawing.Size(76, 20)
        Me.BoxUntAnteil.TabIndex = 13
        Me.BoxUntAnteil.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'BoxEnabled
        '
        Me.BoxEnabled.AutoSize = True
        Me.BoxEnabled.Location = New System.Drawing.Point(141, 3)
        Me.BoxEnabled.Name = "BoxEnabled"
        Me.BoxEnabled.Size = New System.Drawing.Size(135, 17)
        Me.BoxEnabled.TabIndex = 14
        Me.BoxEnabled.Text = "Steuerabzug aktivieren"
        Me.BoxEnabled.UseVisualStyleBackColor = True
        '
        'BoxPersoenlicheSteuer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PslSteuer)
        Me.Name = "BoxPersoenlicheSteuer"
        Me.Size = New System.Drawing.Size(425, 148)
        Me.PslSteuer.ResumeLayout(False)
        Me.PslSteuer.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PslSteuer As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblVerkaufsSteuer As System.Windows.Forms.Label
    Friend WithEvents BoxVerkaufsSteuer As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents LblZeit As System.Windows.Forms.Label
    Friend WithEvents BoxUntAnteil As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents BoxVerkaufsart As System.Windows.Forms.ComboBox
    Friend WithEvents LblMethode As System.Windows.Forms.Label
    Friend WithEvents LablDiskontFakt As System.Windows.Forms.Label
    Friend WithEvents BoxPslSteuer As Evdavik.BaseCtrl.PercentBox
    Friend WithEvents BoxEnabled As System.Windows.Forms.CheckBox

End Class
