<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BoxMultiplikator
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Multiplikatoransatz = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ZDGMax = New Evdavik.BaseCtrl.DoubleBox()
        Me.MNettoVerb = New Evdavik.BaseCtrl.DoubleBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.MEigenkapital = New Evdavik.BaseCtrl.DoubleBox()
        Me.MGewinnNachSteuern = New Evdavik.BaseCtrl.DoubleBox()
        Me.MCashFlow = New Evdavik.BaseCtrl.DoubleBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.MEBIT = New Evdavik.BaseCtrl.DoubleBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.MUmsatz = New Evdavik.BaseCtrl.DoubleBox()
        Me.CmbJahr = New System.Windows.Forms.ComboBox()
        Me.Multiplikatoransatz.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'errorProvider1
        '
        Me.components = New System.ComponentModel.Container()
        Dim errorProvider1 As New System.Windows.Forms.ErrorProvider(Me.components)
        '
        'Multiplikatoransatz
        '
        Me.Multiplikatoransatz.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Multiplikatoransatz.BackColor = System.Drawing.Color.Transparent
        Me.Multiplikatoransatz.Controls.Add(Me.TableLayoutPanel1)
        Me.Multiplikatoransatz.Location = New System.Drawing.Point(0, 0)
        Me.Multiplikatoransatz.Name = "Multiplikatoransatz"
        Me.Multiplikatoransatz.Size = New System.Drawing.Size(279, 229)
        Me.Multiplikatoransatz.TabIndex = 26
        Me.Multiplikatoransatz.TabStop = False
        Me.Multiplikatoransatz.Text = "Multiplikator-Ansatz"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.Controls.Add(Me.ZDGMax, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.MNettoVerb, 2, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label25, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label27, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.MEigenkapital, 2, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.MGewinnNachSteuern, 2, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.MCashFlow, 2, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label22, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.Label31, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.MEBIT, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label30, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label29, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.MUmsatz, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.CmbJahr, 2, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 18)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 9
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(273, 201)
        Me.TableLayoutPanel1.TabIndex = 27
        '
        'ZDGMax
        '
        Me.ZDGMax.ErrorProvider = errorProvider1
        Me.ZDGMax.Location = New System.Drawing.Point(192, 28)
        Me.ZDGMax.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.ZDGMax.MaxExclusive = False
        Me.ZDGMax.MaxValue = 1.7976931348623157E+308
        Me.ZDGMax.MinExclusive = False
        Me.ZDGMax.MinValue = 0R
        Me.ZDGMax.Name = "ZDGMax"
        Me.ZDGMax.Size = New System.Drawing.Size(75, 20)
        Me.ZDGMax.TabIndex = 13
        Me.ZDGMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'MNettoVerb
        '
        Me.MNettoVerb.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.MNettoVerb.ErrorProvider = errorProvider1
        Me.MNettoVerb.Location = New System.Drawing.Point(195, 180)
        Me.MNettoVerb.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.MNettoVerb.MaxExclusive = False
        Me.MNettoVerb.MaxValue = 1.7976931348623157E+308
        Me.MNettoVerb.MinExclusive = False
        Me.MNettoVerb.MinValue = 0R
        Me.MNettoVerb.Name = "MNettoVerb"
        Me.MNettoVerb.Size = New System.Drawing.Size(72, 20)
        Me.MNettoVerb.TabIndex = 15
        Me.MNettoVerb.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(145, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Zinsdeckungsgrad Maximum:"
        '
        'Label25
        '
        Me.Label25.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(3, 70)
        Me.Label25.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label25.MaximumSize = New System.Drawing.Size(250, 80)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(101, 20)
        Me.Label25.TabIndex = 0
        Me.Label25.Text = "Umsatz-Multiplikator"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label27
        '
        Me.Label27.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(3, 92)
        Me.Label27.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label27.MaximumSize = New System.Drawing.Size(250, 80)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(90, 20)
        Me.Label27.TabIndex = 1
        Me.Label27.Text = "EBIT-Multiplikator"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MEigenkapital
        '
        Me.MEigenkapital.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.MEigenkapital.ErrorProvider = errorProvider1
        Me.MEigenkapital.Location = New System.Drawing.Point(195, 158)
        Me.MEigenkapital.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.MEigenkapital.MaxExclusive = False
        Me.MEigenkapital.MaxValue = 1.7976931348623157E+308
        Me.MEigenkapital.MinExclusive = False
        Me.MEigenkapital.MinValue = 0R
        Me.MEigenkapital.Name = "MEigenkapital"
        Me.MEigenkapital.Size = New System.Drawing.Size(72, 20)
        Me.MEigenkapital.TabIndex = 11
        Me.MEigenkapital.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'MGewinnNachSteuern
        '
        Me.MGewinnNachSteuern.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.MGewinnNachSteuern.ErrorProvider = errorProvider1
        Me.MGewinnNachSteuern.Location = New System.Drawing.Point(195, 136)
        Me.MGewinnNachSteuern.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.MGewinnNachSteuern.MaxExclusive = False
        Me.MGewinnNachSteuern.MaxValue = 1.7976931348623157E+308
        Me.MGewinnNachSteuern.MinExclusive = False
        Me.MGewinnNachSteuern.MinValue = 0R
        Me.MGewinnNachSteuern.Name = "MGewinnNachSteuern"
        Me.MGewinnNachSteuern.Size = New System.Drawing.Size(72, 20)
        Me.MGewinnNachSteuern.TabIndex = 8
        Me.MGewinnNachSteuern.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'MCashFlow
        '
        Me.MCashFlow.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.MCashFlow.ErrorProvider = errorProvider1
        Me.MCashFlow.Location = New System.Drawing.Point(195, 114)
        Me.MCashFlow.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.MCashFlow.MaxExclusive = False
        Me.MCashFlow.MaxValue = 1.7976931348623157E+308
        Me.MCashFlow.MinExclusive = False
        Me.MCashFlow.MinValue = 0R
        Me.MCashFlow.Name = "MCashFlow"
        Me.MCashFlow.Size = New System.Drawing.Size(72, 20)
        Me.MCashFlow.TabIndex = 5
        Me.MCashFlow.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Jahr:"
        '
        'Label22
        '
        Me.Label22.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(3, 180)
        Me.Label22.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label22.MaximumSize = New System.Drawing.Size(250, 80)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(117, 20)
        Me.Label22.TabIndex = 12
        Me.Label22.Text = "Netto-Verbindlichkeiten"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label31
        '
        Me.Label31.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(3, 114)
        Me.Label31.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label31.MaximumSize = New System.Drawing.Size(250, 80)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(115, 20)
        Me.Label31.TabIndex = 4
        Me.Label31.Text = "Cash-Flow Multiplikator"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MEBIT
        '
        Me.MEBIT.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.MEBIT.ErrorProvider = errorProvider1
        Me.MEBIT.Location = New System.Drawing.Point(195, 92)
        Me.MEBIT.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.MEBIT.MaxExclusive = False
        Me.MEBIT.MaxValue = 1.7976931348623157E+308
        Me.MEBIT.MinExclusive = False
        Me.MEBIT.MinValue = 0R
        Me.MEBIT.Name = "MEBIT"
        Me.MEBIT.Size = New System.Drawing.Size(72, 20)
        Me.MEBIT.TabIndex = 2
        Me.MEBIT.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label30
        '
        Me.Label30.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(3, 136)
        Me.Label30.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label30.MaximumSize = New System.Drawing.Size(250, 80)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(169, 20)
        Me.Label30.TabIndex = 3
        Me.Label30.Text = "Gewinn nach Steuern Multiplikator"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label29
        '
        Me.Label29.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(3, 158)
        Me.Label29.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label29.MaximumSize = New System.Drawing.Size(250, 80)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(177, 20)
        Me.Label29.TabIndex = 2
        Me.Label29.Text = "bilanzielles Eigenkapital-Multiplikator"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MUmsatz
        '
        Me.MUmsatz.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.MUmsatz.ErrorProvider = errorProvider1
        Me.MUmsatz.Location = New System.Drawing.Point(195, 70)
        Me.MUmsatz.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.MUmsatz.MaxExclusive = False
        Me.MUmsatz.MaxValue = 1.7976931348623157E+308
        Me.MUmsatz.MinExclusive = False
        Me.MUmsatz.MinValue = 0R
        Me.MUmsatz.Name = "MUmsatz"
        Me.MUmsatz.Size = New System.Drawing.Size(72, 20)
        Me.MUmsatz.TabIndex = 1
        Me.MUmsatz.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CmbJahr
        '
        Me.CmbJahr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbJahr.FormattingEnabled = True
        Me.CmbJahr.Items.AddRange(New Object() {"Letztes IST - Jahr", "erstes PLAN - Jahr"})
        Me.CmbJahr.Location = New System.Drawing.Point(192, 3)
        Me.CmbJahr.Name = "CmbJahr"
        Me.CmbJahr.Size = New System.Drawing.Size(78, 21)
        Me.CmbJahr.TabIndex = 4
        '
        'BoxMultiplikator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Multiplikatoransatz)
        Me.Name = "BoxMultiplikator"
        Me.Size = New System.Drawing.Size(284, 232)
        Me.Multiplikatoransatz.ResumeLayout(False)
        Me.Multiplikatoransatz.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Multiplikatoransatz As System.Windows.Forms.GroupBox
    Friend WithEvents MNettoVerb As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents MCashFlow As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents MGewinnNachSteuern As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents MEBIT As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents MEigenkapital As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents MUmsatz As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CmbJahr As System.Windows.Forms.ComboBox
    Friend WithEvents ZDGMax As Evdavik.BaseCtrl.DoubleBox
    Friend WithEvents errorProvider1 As System.Windows.Forms.ErrorProvider
End Class
