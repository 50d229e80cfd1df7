<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BoxWACC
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
        Me.WACCBerechnungen = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Fremdkapitalzins = New Evdavik.BaseCtrl.PercentBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Zinskorrektur = New Evdavik.BaseCtrl.PercentBox()
        Me.Dauer = New Evdavik.BaseCtrl.IntBox()
        Me.cur1 = New System.Windows.Forms.Label()
        Me.EKBedarf = New System.Windows.Forms.Label()
        Me.UsePensionskosten = New System.Windows.Forms.CheckBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.WACCTyp = New System.Windows.Forms.ComboBox()
        Me.WACC = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.FormEKK1 = New norlebex.UWert.Forms.FormEKK()
        Me.FormFKK1 = New norlebex.UWert.Forms.FormFKK()
        Me.LabelPDAnpassen = New System.Windows.Forms.Label()
        Me.BoxPDAnpassen = New System.Windows.Forms.ComboBox()
        Me.LabelBörsenwert = New System.Windows.Forms.Label()
        Me.BoxBoersenwert = New Evdavik.BaseCtrl.PercentBox()
        Me.CURBoersenwert = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'WACCBerechnungen
        '
        Me.WACCBerechnungen.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WACCBerechnungen.BackColor = System.Drawing.Color.Transparent
        Me.WACCBerechnungen.Location = New System.Drawing.Point(0, 0)
        Me.WACCBerechnungen.Name = "WACCBerechnungen"
        Me.WACCBerechnungen.Size = New System.Drawing.Size(200, 100)
        Me.WACCBerechnungen.TabIndex = 0
        Me.WACCBerechnungen.TabStop = False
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
        Me.TableLayoutPanel1.Controls.Add(Me.Fremdkapitalzins, 2, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Fremdkapitalzins
        '
        Me.Fremdkapitalzins.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Fremdkapitalzins.EmptyStringValue = Double.NaN
        Me.Fremdkapitalzins.ErrorProvider = Nothing
        Me.Fremdkapitalzins.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Fremdkapitalzins.Location = New System.Drawing.Point(150, 1)
        Me.Fremdkapitalzins.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Fremdkapitalzins.MaxExclusive = False
        Me.Fremdkapitalzins.MaxValue = 1.7976931348623157E+308R
        Me.Fremdkapitalzins.MinExclusive = False
        Me.Fremdkapitalzins.MinValue = -1.7976931348623157E+308R
        Me.Fremdkapitalzins.Name = "Fremdkapitalzins"
        Me.Fremdkapitalzins.Size = New System.Drawing.Size(47, 20)
        Me.Fremdkapitalzins.TabIndex = 1
        Me.Fremdkapitalzins.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label40
        '
        Me.Label40.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label40.AutoSize = True
        Me.Label40.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label40.Location = New System.Drawing.Point(357, 204)
        Me.Label40.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(15, 20)
        Me.Label40.TabIndex = 189
        Me.Label40.Text = "%"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.AutoSize = True
        Me.GroupBox1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.TableLayoutPanel2)
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(371, 269)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "WACC-Berechnung für Dcf"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.ColumnCount = 4
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.Label1, 3, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.Label9, 3, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Zinskorrektur, 2, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.Dauer, 2, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.cur1, 3, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.EKBedarf, 2, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.UsePensionskosten, 0, 7)
        Me.TableLayoutPanel2.Controls.Add(Me.Label16, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label5, 3, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.WACCTyp, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.WACC, 2, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label39, 0, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.Label13, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label17, 0, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.FormEKK1, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.FormFKK1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelPDAnpassen, 0, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.BoxPDAnpassen, 2, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelBörsenwert, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.BoxBoersenwert, 2, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.CURBoersenwert, 3, 3)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(6, 19)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 9
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(362, 231)
        Me.TableLayoutPanel2.TabIndex = 231
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(326, 160)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(15, 20)
        Me.Label1.TabIndex = 189
        Me.Label1.Text = "%"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(326, 118)
        Me.Label9.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(33, 20)
        Me.Label9.TabIndex = 193
        Me.Label9.Text = "Jahre"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Zinskorrektur
        '
        Me.Zinskorrektur.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Zinskorrektur.EmptyStringValue = Double.NaN
        Me.Zinskorrektur.ErrorProvider = Nothing
        Me.Zinskorrektur.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Zinskorrektur.Location = New System.Drawing.Point(220, 160)
        Me.Zinskorrektur.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Zinskorrektur.MaxExclusive = False
        Me.Zinskorrektur.MaxValue = 1.7976931348623157E+308R
        Me.Zinskorrektur.MinExclusive = False
        Me.Zinskorrektur.MinValue = -1.7976931348623157E+308R
        Me.Zinskorrektur.Name = "Zinskorrektur"
        Me.Zinskorrektur.Size = New System.Drawing.Size(100, 20)
        Me.Zinskorrektur.TabIndex = 5
        Me.Zinskorrektur.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Dauer
        '
        Me.Dauer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Dauer.ErrorProvider = Nothing
        Me.Dauer.Location = New System.Drawing.Point(248, 118)
        Me.Dauer.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Dauer.MaxValue = 2147483647
        Me.Dauer.MinValue = -2147483648
        Me.Dauer.Name = "Dauer"
        Me.Dauer.Size = New System.Drawing.Size(72, 20)
        Me.Dauer.TabIndex = 4
        Me.Dauer.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cur1
        '
        Me.cur1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cur1.AutoSize = True
        Me.cur1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.cur1.Location = New System.Drawing.Point(326, 140)
        Me.cur1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.cur1.Name = "cur1"
        Me.cur1.Size = New System.Drawing.Size(13, 18)
        Me.cur1.TabIndex = 176
        Me.cur1.Text = "€"
        Me.cur1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'EKBedarf
        '
        Me.EKBedarf.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.EKBedarf.BackColor = System.Drawing.Color.FromArgb(CType(CType(185, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.EKBedarf.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EKBedarf.Location = New System.Drawing.Point(199, 140)
        Me.EKBedarf.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.EKBedarf.Name = "EKBedarf"
        Me.EKBedarf.Size = New System.Drawing.Size(98, 18)
        Me.EKBedarf.TabIndex = 185
        Me.EKBedarf.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'UsePensionskosten
        '
        Me.UsePensionskosten.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.UsePensionskosten.AutoSize = True
        Me.TableLayoutPanel2.SetColumnSpan(Me.UsePensionskosten, 3)
        Me.UsePensionskosten.Location = New System.Drawing.Point(3, 184)
        Me.UsePensionskosten.Name = "UsePensionskosten"
        Me.UsePensionskosten.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.UsePensionskosten.Size = New System.Drawing.Size(260, 17)
        Me.UsePensionskosten.TabIndex = 6
        Me.UsePensionskosten.Text = "Pensionsrückstellungskostensatz berücksichtigen"
        Me.UsePensionskosten.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label16.AutoSize = True
        Me.TableLayoutPanel2.SetColumnSpan(Me.Label16, 2)
        Me.Label16.Location = New System.Drawing.Point(3, 118)
        Me.Label16.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(184, 20)
        Me.Label16.TabIndex = 192
        Me.Label16.Text = "Planungsdauer für Eigenkapitalbedarf"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(326, 69)
        Me.Label5.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(15, 25)
        Me.Label5.TabIndex = 166
        Me.Label5.Text = "%"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'WACCTyp
        '
        Me.WACCTyp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WACCTyp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.WACCTyp.Location = New System.Drawing.Point(48, 71)
        Me.WACCTyp.Name = "WACCTyp"
        Me.WACCTyp.Size = New System.Drawing.Size(125, 21)
        Me.WACCTyp.TabIndex = 3
        '
        'WACC
        '
        Me.WACC.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.WACC.BackColor = System.Drawing.Color.FromArgb(CType(CType(185, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.WACC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.WACC.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.WACC.Location = New System.Drawing.Point(199, 72)
        Me.WACC.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.WACC.Name = "WACC"
        Me.WACC.Size = New System.Drawing.Size(98, 18)
        Me.WACC.TabIndex = 164
        Me.WACC.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label39
        '
        Me.Label39.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label39.AutoSize = True
        Me.TableLayoutPanel2.SetColumnSpan(Me.Label39, 2)
        Me.Label39.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label39.Location = New System.Drawing.Point(3, 160)
        Me.Label39.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(190, 20)
        Me.Label39.TabIndex = 187
        Me.Label39.Text = "Zinskorrektur bei negativen Zahlungen"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label13
        '
        Me.Label13.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label13.Location = New System.Drawing.Point(3, 69)
        Me.Label13.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(39, 25)
        Me.Label13.TabIndex = 163
        Me.Label13.Text = "WACC"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me.Label17.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label17.AutoSize = True
        Me.TableLayoutPanel2.SetColumnSpan(Me.Label17, 2)
        Me.Label17.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label17.Location = New System.Drawing.Point(3, 140)
        Me.Label17.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(95, 18)
        Me.Label17.TabIndex = 175
        Me.Label17.Text = "Eigenkapitalbedarf"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FormEKK1
        '
        Me.FormEKK1.Allowed = CType(((((norlebex.UWert.EKKMethods.manuell Or norlebex.UWert.EKKMethods.wertortientiert) _
            Or norlebex.UWert.EKKMethods.autonom) _
            Or norlebex.UWert.EKKMethods.beta) _
            Or norlebex.UWert.EKKMethods.rating), norlebex.UWert.EKKMethods)
        Me.FormEKK1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FormEKK1.AutoSize = True
        Me.FormEKK1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.SetColumnSpan(Me.FormEKK1, 4)
        Me.FormEKK1.Location = New System.Drawing.Point(3, 37)
        Me.FormEKK1.Name = "FormEKK1"
        Me.FormEKK1.Size = New System.Drawing.Size(356, 28)
        Me.FormEKK1.TabIndex = 231
        '
        'FormFKK1
        '
        Me.FormFKK1.Allowed = CType(((norlebex.UWert.FKKMethods.manuell Or norlebex.UWert.FKKMethods.zinsen) _
            Or norlebex.UWert.FKKMethods.kosten), norlebex.UWert.FKKMethods)
        Me.FormFKK1.AutoSize = True
        Me.FormFKK1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.SetColumnSpan(Me.FormFKK1, 4)
        Me.FormFKK1.Location = New System.Drawing.Point(3, 3)
        Me.FormFKK1.Name = "FormFKK1"
        Me.FormFKK1.Size = New System.Drawing.Size(355, 28)
        Me.FormFKK1.TabIndex = 232
        '
        'LabelPDAnpassen
        '
        Me.LabelPDAnpassen.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LabelPDAnpassen.AutoSize = True
        Me.TableLayoutPanel2.SetColumnSpan(Me.LabelPDAnpassen, 2)
        Me.LabelPDAnpassen.Location = New System.Drawing.Point(3, 211)
        Me.LabelPDAnpassen.Name = "LabelPDAnpassen"
        Me.LabelPDAnpassen.Size = New System.Drawing.Size(78, 13)
        Me.LabelPDAnpassen.TabIndex = 233
        Me.LabelPDAnpassen.Text = "PD-Anpassung"
        '
        'BoxPDAnpassen
        '
        Me.BoxPDAnpassen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BoxPDAnpassen.FormattingEnabled = True
        Me.BoxPDAnpassen.Location = New System.Drawing.Point(199, 207)
        Me.BoxPDAnpassen.Name = "BoxPDAnpassen"
        Me.BoxPDAnpassen.Size = New System.Drawing.Size(121, 21)
        Me.BoxPDAnpassen.TabIndex = 234
        '
        'LabelBörsenwert
        '
        Me.LabelBörsenwert.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.LabelBörsenwert.AutoSize = True
        Me.LabelBörsenwert.Location = New System.Drawing.Point(48, 99)
        Me.LabelBörsenwert.Name = "LabelBörsenwert"
        Me.LabelBörsenwert.Size = New System.Drawing.Size(60, 13)
        Me.LabelBörsenwert.TabIndex = 235
        Me.LabelBörsenwert.Text = "Börsenwert"
        '
        'BoxBoersenwert
        '
        Me.BoxBoersenwert.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.BoxBoersenwert.EmptyStringValue = Double.NaN
        Me.BoxBoersenwert.ErrorProvider = Nothing
        Me.BoxBoersenwert.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BoxBoersenwert.Location = New System.Drawing.Point(220, 96)
        Me.BoxBoersenwert.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.BoxBoersenwert.MaxExclusive = False
        Me.BoxBoersenwert.MaxValue = 1.7976931348623157E+308R
        Me.BoxBoersenwert.MinExclusive = False
        Me.BoxBoersenwert.MinValue = -1.7976931348623157E+308R
        Me.BoxBoersenwert.Name = "BoxBoersenwert"
        Me.BoxBoersenwert.Size = New System.Drawing.Size(100, 20)
        Me.BoxBoersenwert.TabIndex = 236
        Me.BoxBoersenwert.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CURBoersenwert
        '
        Me.CURBoersenwert.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CURBoersenwert.AutoSize = True
        Me.CURBoersenwert.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(25, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.CURBoersenwert.Location = New System.Drawing.Point(326, 96)
        Me.CURBoersenwert.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.CURBoersenwert.Name = "CURBoersenwert"
        Me.CURBoersenwert.Size = New System.Drawing.Size(13, 20)
        Me.CURBoersenwert.TabIndex = 237
        Me.CURBoersenwert.Text = "€"
        Me.CURBoersenwert.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BoxWACC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "BoxWACC"
        Me.Size = New System.Drawing.Size(378, 296)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents WACCBerechnungen As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents Fremdkapitalzins As Evdavik.BaseCtrl.PercentBox
    Dim WithEvents Label40 As System.Windows.Forms.Label
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents Zinskorrektur As Evdavik.BaseCtrl.PercentBox
    Private WithEvents Dauer As Evdavik.BaseCtrl.IntBox
    Private WithEvents cur1 As System.Windows.Forms.Label
    Private WithEvents EKBedarf As System.Windows.Forms.Label
    Private WithEvents UsePensionskosten As System.Windows.Forms.CheckBox
    Private WithEvents Label16 As System.Windows.Forms.Label
    Private WithEvents Label5 As System.Windows.Forms.Label
    Dim WithEvents WACCTyp As System.Windows.Forms.ComboBox
    Private WithEvents WACC As System.Windows.Forms.Label
    Private WithEvents Label39 As System.Windows.Forms.Label
    Private WithEvents Label13 As System.Windows.Forms.Label
    Private WithEvents Label17 As System.Windows.Forms.Label
    Private WithEvents FormEKK1 As FormEKK
    Friend WithEvents FormFKK1 As FormFKK
    Friend WithEvents LabelPDAnpassen As Label
    Friend WithEvents BoxPDAnpassen As ComboBox
    Friend WithEvents LabelBörsenwert As Label
    Private WithEvents BoxBoersenwert As Evdavik.BaseCtrl.PercentBox
    Private WithEvents CURBoersenwert As Label
End Class
