' Edits one asset (Anlage). The anlage setter copies the asset into text boxes, radio sets and the
' Bilanzposition list, and the getter writes them back. The table dt2, shown in DataGrid2, holds
' one row per balance interval; UpdateZahlungsreihe fills it from a ComputedAnlageData run. Its
' four input columns feed back into the asset's per-period entries through OnColumnChanged. The
' counter m_set gates all this: while it is above zero, recalculation and write-back are skipped,
' so events raised while loading or filling do not recurse. AnlageIntervalle must be assigned
' before anlage, because the anlage setter re-applies m_orgintervalle.
Imports Evdavik
Imports Evdavik.Services
Imports teldarel.data

''' --- <summary>
''' --- Kontrollen zum Editieren der Anlagen.
''' --- </summary>
Partial Public Class FormAnlage: _
    Inherits BaseCtrl.BaseControl: _
    Implements ICultureChanged

    '--- Dieses DataTable enthält die eindimensionalen Zahlen des Anlagespiegels
    Protected dt2 As DataTable

    '--- Die angezeigte Anlage
    Protected m_anlage As Anlage

    '--- Die Intervallstruktur der berechneten Bilanzen
    Protected m_intervalle As AnlageIntervalle

    '--- Die ursprüngliche Struktur zum Zurücksetzen des Datums
    Protected m_orgintervalle As AnlageIntervalle

    '--- Ein Radiobutton-Set für die Abschreibung
    Protected m_afatyp As BaseCtrl.RadioCollection(Of Anlage.Abschreibungstyp)

    ''' <summary>
    ''' Maps RadioInvestition1 to False and RadioInvestition2 to True; the checked value becomes
    ''' anlage.investitionsregel.
    ''' </summary>
    Protected m_investition As BaseCtrl.RadioCollection(Of Boolean)

    ''' <summary>
    ''' Year-end data passed unchanged to every AnlageIntervalle.Calculate call.
    ''' </summary>
    Protected m_jj() As Jahresabschluss

#Region "State control"
    ''' <summary>
    ''' Lock depth: zero means unlocked, and each LockUpdate must be matched by exactly one
    ''' UnlockUpdate.
    ''' </summary>
    Protected m_set As Integer = 0

    '--- <summary>
    '--- Sperrt das automatische Update der Daten.
    '--- </summary>
    Public Sub LockUpdate()
        ' Locks nest: Lock, Lock, Unlock leaves 1 and nothing recalculates; the second Unlock
        ' reaches 0 and recalculates.
        m_set += 1
    End Sub

    '--- <summary>
    '--- Entsperrt das automatische Update der Daten
    '--- </summary>
    Public Sub UnlockUpdate(Optional ByVal bUpdate As Boolean = True)
        m_set -= 1
        ' The recalculation methods pass False here themselves, so releasing their own lock does
        ' not start another recalculation.
        If m_set = 0 And bUpdate Then
            UpdateZahlungsreihe()
        End If
    End Sub
#End Region

#Region "Anlage dependend propertes"
    ''' --- <summary>
    ''' --- Setzt die Daten der Jahresabschlüsse, die für die Berechnungen verwendet werden.
    ''' ---</summary>
    Public WriteOnly Property JJ() As Jahresabschluss()
        Set(ByVal value As Jahresabschluss())
            ' Only stored; the values take effect at the next recalculation.
            m_jj = value
        End Set
    End Property

    ''' <summary>
    ''' Factor inventory that is only forwarded to FormInstrumente1.SetAnlage.
    ''' </summary>
    Protected m_fi As Risikofaktor.Faktoreninventar

    Public Property fi() As Risikofaktor.Faktoreninventar
        Get
            Return m_fi
        End Get
        Set(ByVal value As Risikofaktor.Faktoreninventar)
            m_fi = value
        End Set
    End Property

    Public Property anlage() As Anlage
        Get
            ' Reading this property has side effects: it pushes every control value into the held
            ' asset and returns that same object.
            m_anlage.bezeichnung = Bezeichnung.Text
            AHK.GetDoubleValue(m_anlage.AHKAnfang)
            Buchwert.GetDoubleValue(m_anlage.BWAnfang)
            FirstInvestition.GetDoubleValue(m_anlage.FirstInvestition)
            FirstAbschreibung.GetDoubleValue(m_anlage.FirstAbschreibung)
            ParameterAfA.GetDoubleValue(m_anlage.InvestitionAfa)
            ParameterUmsatz.GetDoubleValue(m_anlage.InvestitionUmsatz)
            AfaPercent.GetDoubleValue(m_anlage.AfaPercent)
            m_anlage.FirstInvestitionManuell = FirstInvestitionManuell.Checked
            m_anlage.FirstAbschreibungManuell = FirstAbschreibungManuell.Checked
            m_anlage.investitionsregel = DirectCast(m_investition.check, Boolean)
            m_anlage.Abschreibung = DirectCast(m_afatyp.check, Anlage.Abschreibungstyp)

            ' A negative index means nothing is selected; this is stored as an empty string, which
            ' the setter maps back to index -1.
            If Bilanzposition.SelectedIndex < 0 Then '--- #2634
                m_anlage.bilanzposition = String.Empty
            Else
                m_anlage.bilanzposition = CStr(Bilanzposition.SelectedValue)
            End If

            ' Commits the table's pending changes, ending any row still in edit, before the rows
            ' are read back.
            dt2.AcceptChanges()

            ' Copies the four input columns back into the asset's entry for each row's start date.
            ' The lower-case names still resolve, because DataTable column lookup falls back to a
            ' case-insensitive match.
            Dim dr As DataRow, rowDate As DateTime
            For Each dr In dt2.Rows
                rowDate = CDate(dr("anfang"))
                With m_anlage(rowDate)
                    .abgaenge = CDbl(dr("abgaenge"))
                    .zuschreibung = CDbl(dr("zuschreibung"))
                    .abschreibung = CDbl(dr("AbschreibungManuell"))
                    .investition = CDbl(dr("InvestitionManuell"))
                End With
            Next dr

            ' The instrument panel is synchronised only when shown, i.e. when the control was
            ' built with bShowLeasing True.
            If FormInstrumente1.Visible = True Then
                FormInstrumente1.GetData()
            End If
            Return m_anlage
        End Get
        Set(ByVal value As Anlage)
            ' Locked so that the TextChanged, CheckedChanged and ValueChanged handlers fired by
            ' the assignments below do not recalculate against a half-loaded asset.
            LockUpdate()

            If m_anlage IsNot Nothing Then
                ' Detaching the previous asset's Modified event stops it from recalculating a
                ' table that now shows another asset.
                RemoveHandler m_anlage.Modified, AddressOf OnModified
            End If
            m_anlage = value

            '--- Clamp date to Mindate as DateTimePickerControl may not be set to null
            Bezeichnung.Text = m_anlage.bezeichnung
            ' A start date before the picker's minimum is replaced by today's date in the asset
            ' itself, before it is shown.
            If m_anlage.anfang < DateTimePicker.MinDateTime Then m_anlage.anfang = Date.Now.Date
            DateTimeBegin.Value = m_anlage.anfang
            If m_anlage IsNot Nothing Then
                AddHandler m_anlage.Modified, AddressOf OnModified
            End If

            AHK.SetDoubleValue(m_anlage.AHKAnfang)
            Buchwert.SetDoubleValue(m_anlage.BWAnfang)

            FirstInvestition.SetDoubleValue(m_anlage.FirstInvestition)
            FirstAbschreibung.SetDoubleValue(m_anlage.FirstAbschreibung)
            ParameterAfA.SetDoubleValue(m_anlage.InvestitionAfa)
            ParameterUmsatz.SetDoubleValue(m_anlage.InvestitionUmsatz)
            AfaPercent.SetDoubleValue(m_anlage.AfaPercent)


            FirstInvestitionManuell.Checked = m_anlage.FirstInvestitionManuell
            FirstAbschreibungManuell.Checked = m_anlage.FirstAbschreibungManuell

            m_investition.check = m_anlage.investitionsregel
            m_afatyp.check = m_anlage.Abschreibung

            '--- #2634, implement empty Bilanzposition for "no choice"
            If m_anlage.bilanzposition = String.Empty Then '--- i.e. default: "no choice"
                ' An empty position means "no choice" and clears the selection.
                Bilanzposition.SelectedIndex = -1
            Else
                Bilanzposition.SelectedValue = m_anlage.bilanzposition
            End If


            ' Re-derives the working intervals from the original structure so that the new asset's
            ' start date is included.
            Me.AnlageIntervalle = m_orgintervalle
            ' Clears dt2 and rebuilds the grid's column styles; the rows are filled when the lock
            ' is released below.
            InitTableBilanz()

            ' Releases the lock taken at the start; when the counter reaches zero, UnlockUpdate
            ' fills dt2 through UpdateZahlungsreihe.
            UnlockUpdate()
            ' CheckedChanged fires only on a change, so the enabled states are set explicitly for
            ' loaded values that equal the previous ones.
            UpdatePanels()

            Dim dr As DataRow, rowDate As DateTime
            ' Runs after the lock is released, so each assignment passes through OnColumnChanged,
            ' which writes the value into the period entry and calls QuickUpdateZahlungsreihe.
            For Each dr In dt2.Rows
                rowDate = CDate(dr("anfang"))
                With m_anlage(rowDate)
                    dr("abgaenge") = .abgaenge
                    dr("zuschreibung") = .zuschreibung
                    dr("AbschreibungManuell") = .abschreibung
                    dr("InvestitionManuell") = .investition
                End With
            Next

            If FormInstrumente1.Visible = True Then
                FormInstrumente1.SetAnlage(m_anlage, fi, m_intervalle)
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Creates the designer controls and registers the control for culture handling; the radio
    ''' collections, the Bilanzposition source and dt2 are created only by the Boolean constructor.
    ''' </summary>
    Public Sub New()
        m_set = 0
        Me.InitializeComponent()
        Basics.ResourceCulture.Handle(Me)
        AfaPercent.NumberFormat = teldarel.common.currency.percentoneoptionaldigit
    End Sub

    ''' <summary>
    ''' Builds everything the anlage property and the grid rely on; bShowLeasing decides whether
    ''' FormInstrumente1 is shown and thus synchronised.
    ''' </summary>
    Public Sub New(ByVal bShowLeasing As Boolean)
        m_set = 0
        Me.InitializeComponent()
        AfaPercent.NumberFormat = teldarel.common.currency.percentoneoptionaldigit
        ' Each radio button maps to one depreciation type, which is read back through check.
        m_afatyp = New BaseCtrl.RadioCollection(Of Anlage.Abschreibungstyp)
        m_afatyp.add(RadioAfa1, Anlage.Abschreibungstyp.Manuell)
        m_afatyp.add(RadioAfa2, Anlage.Abschreibungstyp.AHKAnfang)
        m_afatyp.add(RadioAfa3, Anlage.Abschreibungstyp.BWAnfang)

        m_investition = New BaseCtrl.RadioCollection(Of Boolean)
        m_investition.add(RadioInvestition1, False)
        m_investition.add(RadioInvestition2, True)

        ' Lookup source for Bilanzposition: value holds the generic position key, display holds
        ' its culture label.
        Dim dt As DataTable = New DataTable
        dt.Columns.Add(New DataColumn("value", GetType(String)))
        dt.Columns.Add(New DataColumn("display", GetType(String)))
        Dim dr As DataRow
        For Each s As String In ASSetup.GenericPositions
            dr = dt.NewRow
            dr("value") = s
            dr("display") = Aggr.CulturePositionLabel.GetLabel(s)
            dt.Rows.Add(dr)
        Next
        Bilanzposition.DataSource = dt
        Bilanzposition.ValueMember = "value"
        Bilanzposition.DisplayMember = "display"

        '--- Tabelle mit Beschriftung erzeugen.
        dt2 = New DataTable("bilanz")
        ' The handlers are attached before the columns exist and fire for every later cell change;
        ' OnColumnChanged filters these through m_set.
        AddHandler dt2.ColumnChanged, AddressOf Me.OnColumnChanged
        AddHandler dt2.ColumnChanging, AddressOf Me.OnColumnChanging
        ' Column order matters: anfang is column 0, which OnColumnChanged reads by index as the
        ' row's start date.
        dt2.Columns.Add(New DataColumn("anfang", GetType(DateTime)))
        dt2.Columns.Add(New DataColumn("Periode", GetType(String)))
        dt2.Columns.Add(New DataColumn("AHKAnfang", GetType(Double)))
        dt2.Columns.Add(New DataColumn("AHKEnde", GetType(Double)))
        dt2.Columns.Add(New DataColumn("BWAnfang", GetType(Double)))
        dt2.Columns.Add(New DataColumn("BWEnde", GetType(Double)))
        dt2.Columns.Add(New DataColumn("InvestitionManuell", GetType(Double)))
        dt2.Columns.Add(New DataColumn("AbschreibungManuell", GetType(Double)))
        dt2.Columns.Add(New DataColumn("Investition", GetType(Double)))
        dt2.Columns.Add(New DataColumn("Abschreibung", GetType(Double)))
        dt2.Columns.Add(New DataColumn("Zuschreibung", GetType(Double)))
        dt2.Columns.Add(New DataColumn("Abgaenge", GetType(Double)))

        '--- Build Finanzinstrumente panel
        FormInstrumente1.Visible = bShowLeasing
    End Sub

    ''' <summary>
    ''' m_orgintervalle keeps the assigned structure unchanged, while m_intervalle is a clone that
    ''' also includes the asset's start date, so each date change starts again from the original.
    ''' </summary>
    Public Property AnlageIntervalle() As AnlageIntervalle
        '--- Intervalle, die dem Control als Grundlage dient
        Get
            Return m_intervalle
        End Get
        Set(ByVal Value As AnlageIntervalle)
            m_orgintervalle = Value
            m_intervalle = Value.Clone
            If m_anlage IsNot Nothing Then m_intervalle.IncludeDate(m_anlage.anfang)
        End Set
    End Property

    ''' <summary>
    ''' Clears dt2 and rebuilds DataGrid2's table style. Only the four input columns are editable
    ''' and every computed column is read-only; anfang gets no style, so it stays hidden.
    ''' </summary>
    Private Sub InitTableBilanz()
        Dim strFormat As String = "#,##0.00"
        dt2.Clear()

        '--- Konfiguration der Tabelle für die GRid-Anzeige
        Dim dv As DataView = dt2.DefaultView
        ' Rows come only from UpdateZahlungsreihe, so the view forbids adding and deleting.
        dv.AllowDelete = False : dv.AllowEdit = True : dv.AllowNew = False
        DataGrid2.DataSource = dv

        DataGrid2.TableStyles.Clear()
        Dim ts As DataGridTableStyle = New DataGridTableStyle()
        ' Must equal dt2's table name "bilanz", or the style is not applied.
        ts.MappingName = "bilanz"

        '--- Beschriftung des Intervalls, für das die Zahlen gelten
        Dim gts As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        gts.MappingName = "Periode"
        gts.HeaderText = _CentralServices.Translator(Central.Instance).Item("VC.Periode")
        gts.Width = 140
        ts.GridColumnStyles.Add(gts)

        '---- AHK am Anfang des Intervalls
        gts = New DataGridTextBoxColumn()
        gts.MappingName = "AHKAnfang"
        gts.HeaderText = _CentralServices.Translator(Central.Instance).Item("VC.AHKAnfang")
        gts.Alignment = HorizontalAlignment.Right
        gts.Format = strFormat
        gts.Width = 100
        gts.ReadOnly = True
        ts.GridColumnStyles.Add(gts)

        '--- Buchwert am Anfang der Periode
        gts = New DataGridTextBoxColumn()
        gts.MappingName = "BWAnfang"
        gts.HeaderText = _CentralServices.Translator(Central.Instance).Item("VC.BWAnfang")
        gts.Alignment = HorizontalAlignment.Right
        gts.Format = strFormat
        gts.Width = 100
        gts.ReadOnly = True
        ts.GridColumnStyles.Add(gts)

        '--- Manuelle Investition in der Periode
        Dim gds As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        gds.MappingName = "InvestitionManuell"
        gds.HeaderText = _CentralServices.Translator(Central.Instance).Item("VC.InvestitionManuell")
        gds.Alignment = HorizontalAlignment.Right
        gds.Format = strFormat
        gds.Width = 120
        ts.GridColumnStyles.Add(gds)

        '--- Investitionen in der Periode
        gts = New DataGridTextBoxColumn()
        gts.MappingName = "Investition"
        gts.HeaderText = _CentralServices.Translator(Central.Instance).Item("VC.Investition")
        gts.Alignment = HorizontalAlignment.Right
        gts.Format = strFormat
        gts.Width = 120
        gts.ReadOnly = True
        ts.GridColumnStyles.Add(gts)


        '--- Manuelle Abschreibung in der Periode
        Dim gds2 As DataGridTextBoxColumn = New DataGridTextBoxColumn()
        gds2.MappingName = "AbschreibungManuell"
        gds2.HeaderText = _CentralServices.Translator(Central.Instance).Item("VC.AbschreibungManuell")
        gds2.Alignment = HorizontalAlignment.Right
        gds2.Format = strFormat
        gds2.Width = 120
        ts.GridColumnStyles.Add(gds2)

        '--- Abschreibung in der Periode
        gts = New DataGridTextBoxColumn()
        gts.MappingName = "Abschreibung"
        gts.HeaderText = _CentralServices.Translator(Central.Instance).Item("VC.Abschreibung")
        gts.Alignment = HorizontalAlignment.Right
        gts.Format = strFormat
        gts.Width = 120
        gts.ReadOnly = True
        ts.GridColumnStyles.Add(gts)

        '--- Zuschreibungen in der Periode
        gts = New DataGridTextBoxColumn()
        gts.MappingName = "Zuschreibung"
        gts.HeaderText = _CentralServices.Translator(Central.Instance).Item("VC.Zuschreibung")
        gts.Format = strFormat
        gts.Width = 100
        gts.Alignment = HorizontalAlignment.Right

        ts.GridColumnStyles.Add(gts)

        '--- Abgänge in der Periode
        gts = New DataGridTextBoxColumn()
        gts.MappingName = "Abgaenge"
        gts.HeaderText = _CentralServices.Translator(Central.Instance).Item("VC.Abgaenge")
        gts.Format = strFormat
        gts.Width = 100
        gts.Alignment = HorizontalAlignment.Right
        ts.GridColumnStyles.Add(gts)

        '--- AHK am Ende des Intervalls
        gts = New DataGridTextBoxColumn()
        gts.MappingName = "AHKEnde"
        gts.HeaderText = _CentralServices.Translator(Central.Instance).Item("VC.AHKEnde")
        gts.Alignment = HorizontalAlignment.Right
        gts.Format = strFormat
        gts.Width = 100
        gts.ReadOnly = True
        ts.GridColumnStyles.Add(gts)

        '--- Buchwert am Ende des Intervalls
        gts = New DataGridTextBoxColumn()
        gts.MappingName = "BWEnde"
        gts.HeaderText = _CentralServices.Translator(Central.Instance).Item("VC.BWEnde")
        gts.Alignment = HorizontalAlignment.Right
        gts.Format = strFormat
        gts.Width = 100
        gts.ReadOnly = True
        ts.RowHeadersVisible = False
        ts.GridColumnStyles.Add(gts)
        DataGrid2.TableStyles.Add(ts)
    End Sub


    ''' <summary>
    ''' Rebuilds dt2 from scratch. One ComputedAnlageData is created from the asset, and Calculate
    ''' runs on it once per balance interval, so row i receives tmp's values after i+1 calls.
    ''' Computed columns come from tmp; the four input columns come from the asset's entry for the
    ''' interval start.
    ''' </summary>
    Private Sub UpdateZahlungsreihe()
        If m_set <> 0 Then
            Return
        End If
        dt2.Clear()
        ' Locked so that setting the input columns does not re-enter OnColumnChanged.
        LockUpdate()
        Dim i As Integer
        Dim dr As DataRow, pp As Interval
        Dim tmp As New ComputedAnlageData(Me.m_anlage)
        Dim pa As PerPeriod
        For i = 0 To Me.AnlageIntervalle.Bilanzintervalle.Length - 1
            pp = Me.AnlageIntervalle.Bilanzintervalle(i)
            dr = dt2.NewRow
            dr("Periode") = String.Format("{0}-{1}", pp.anfang.ToShortDateString(), pp.ende.ToShortDateString())
            dr("anfang") = pp.anfang
            Me.AnlageIntervalle.Calculate(tmp, Me.m_jj)
            pa = m_anlage(pp.anfang)
            dr("AHKAnfang") = tmp.AHKAnfang
            dr("AHKEnde") = tmp.AHKEnde
            dr("BWAnfang") = tmp.BWAnfang
            dr("BWEnde") = tmp.BWEnde
            dr("Abschreibung") = tmp.Abschreibung
            dr("Investition") = tmp.Investition
            dr("InvestitionManuell") = pa.investition
            dr("AbschreibungManuell") = pa.abschreibung
            dr("Zuschreibung") = pa.zuschreibung
            dr("Abgaenge") = pa.abgaenge
            dt2.Rows.Add(dr)
        Next
        ' Passing False keeps UnlockUpdate from calling this method again, which would recurse
        ' without end.
        UnlockUpdate(False)
        DataGrid2.Refresh()
    End Sub

    '--- #1646, pass double values without recalculating the table
    Private Sub QuickUpdateZahlungsreihe(ByVal skiprow As DataRow, ByVal skipcolumn As String)
        ' Lighter refresh after one cell edit. It runs the same Calculate sequence as
        ' UpdateZahlungsreihe but rewrites only Abschreibung, Investition and the input columns,
        ' so the AHK and Buchwert columns keep their values.
        If m_set > 0 Then
            Return
        End If

        ' Rows are addressed by index, so the method stops when the table was not built for the
        ' current intervals.
        If dt2.Rows.Count <> Me.AnlageIntervalle.Bilanzintervalle.Length Then
            Return
        End If

        LockUpdate()
        Dim i As Integer
        Dim dr As DataRow
        Dim tmp As New ComputedAnlageData(Me.m_anlage)
        Dim pa As PerPeriod
        For i = 0 To Me.AnlageIntervalle.Bilanzintervalle.Length - 1
            Me.AnlageIntervalle.Calculate(tmp, Me.m_jj)
            pa = m_anlage(Me.AnlageIntervalle.Bilanzintervalle(i).anfang)
            dr = dt2.Rows(i)
            ' The edited cell keeps the value just entered. For example, after editing Abgaenge in
            ' row 2, that row gets fresh InvestitionManuell, AbschreibungManuell and Zuschreibung
            ' values but keeps its Abgaenge cell.
            If dr Is skiprow Then
                If skipcolumn <> "InvestitionManuell" Then dr("InvestitionManuell") = pa.investition
                If skipcolumn <> "AbschreibungManuell" Then dr("AbschreibungManuell") = pa.abschreibung
                If skipcolumn <> "Zuschreibung" Then dr("Zuschreibung") = pa.zuschreibung
                If skipcolumn <> "Abgaenge" Then dr("Abgaenge") = pa.abgaenge
            Else
                dr("InvestitionManuell") = pa.investition
                dr("AbschreibungManuell") = pa.abschreibung
                dr("Zuschreibung") = pa.zuschreibung
                dr("Abgaenge") = pa.abgaenge
            End If
            dr("Abschreibung") = tmp.Abschreibung
            dr("Investition") = tmp.Investition
        Next
        ' False again prevents a follow-up full recalculation.
        UnlockUpdate(False)
    End Sub

    Private Sub DateTimeBegin_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DateTimeBegin.ValueChanged
        ' Stores only the date part, then resets the intervals from the original so that the new
        ' date is included without earlier ones; the recalculation is skipped while locked.
        m_anlage.anfang = DateTimeBegin.Value.Date
        Me.AnlageIntervalle = m_orgintervalle
        UpdateZahlungsreihe()
    End Sub

    Private Sub Bezeichnung_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Bezeichnung.TextChanged
        ' Name change only; no recalculation.
        m_anlage.bezeichnung = Bezeichnung.Text
    End Sub

#Region "Buttons and deletion Handling"
    Private Sub ButtonDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonDelete.Click
        ' Deletion is delegated to the asset.
        m_anlage.RequestDelete()
    End Sub

    ''' <summary>
    ''' Raised by the held asset; the table is recomputed unless locked.
    ''' </summary>
    Private Sub OnModified(ByVal k As Anlage)
        UpdateZahlungsreihe()
    End Sub

    Private Sub FirstInvestitionManuell_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FirstInvestitionManuell.CheckedChanged
        ' Enables the amount field only for manual entry and stores the flag without
        ' recalculating.
        FirstInvestition.Enabled = FirstInvestitionManuell.Checked
        m_anlage.FirstInvestitionManuell = FirstInvestitionManuell.Checked
    End Sub

    Private Sub FirstAbschreibungManuell_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles FirstAbschreibungManuell.CheckedChanged
        FirstAbschreibung.Enabled = FirstAbschreibungManuell.Checked
        m_anlage.FirstAbschreibungManuell = FirstAbschreibungManuell.Checked
    End Sub

    Private Sub RadioInvestition1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioInvestition1.CheckedChanged
        ' CheckedChanged fires on both checking and unchecking, so this also runs when
        ' RadioInvestition2 is picked. The panel is enabled only when manual is not chosen, and
        ' the rule is stored without recalculating.
        PanelInvestition.Enabled = Not (RadioInvestition1.Checked)
        m_anlage.investitionsregel = DirectCast(m_investition.check, Boolean)
    End Sub

    Private Sub RadioAfa1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioAfa1.CheckedChanged
        ' Same pattern for depreciation; the recalculation after switching to a percentage type
        ' comes from the RadioAfa2 and RadioAfa3 handlers.
        PanelAbschreibung.Enabled = Not (RadioAfa1.Checked)
        m_anlage.Abschreibung = DirectCast(m_afatyp.check, Anlage.Abschreibungstyp)
    End Sub

    Private Sub UpdatePanels()
        ' Derives every enabled state from the current checks, independent of which events have
        ' fired.
        FirstInvestition.Enabled = FirstInvestitionManuell.Checked
        FirstAbschreibung.Enabled = FirstAbschreibungManuell.Checked
        PanelInvestition.Enabled = Not CBool(RadioInvestition1.Checked)
        PanelAbschreibung.Enabled = Not CBool(RadioAfa1.Checked)
    End Sub
#End Region

    Private Sub AHK_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AHK.TextChanged
        ' Stores the parsed amount and recomputes; while the setter's lock is held, the
        ' recalculation returns immediately.
        AHK.GetDoubleValue(m_anlage.AHKAnfang)
        UpdateZahlungsreihe()
    End Sub

    Private Sub Buchwert_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Buchwert.TextChanged
        Buchwert.GetDoubleValue(m_anlage.BWAnfang)
        UpdateZahlungsreihe()
    End Sub

    Private Sub RadioInvestition2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioInvestition2.CheckedChanged
        ' Both investment radios store the rule; neither recalculates.
        m_anlage.investitionsregel = DirectCast(Me.m_investition.check, Boolean)
    End Sub

    Private Sub RadioAfa2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioAfa2.CheckedChanged
        m_anlage.Abschreibung = DirectCast(Me.m_afatyp.check, Anlage.Abschreibungstyp)
        UpdateZahlungsreihe()
    End Sub

    Private Sub RadioAfa3_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioAfa3.CheckedChanged
        m_anlage.Abschreibung = DirectCast(Me.m_afatyp.check, Anlage.Abschreibungstyp)
        UpdateZahlungsreihe()
    End Sub

    Private Sub ParameterAfA_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ParameterAfA.TextChanged
        ' Stored without recalculation; the grid shows the effect at the next recalculation.
        ParameterAfA.GetDoubleValue(m_anlage.InvestitionAfa)
    End Sub

    Private Sub ParameterUmsatz_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ParameterUmsatz.TextChanged
        ParameterUmsatz.GetDoubleValue(m_anlage.InvestitionUmsatz)
    End Sub

    Private Sub FirstInvestition_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles FirstInvestition.TextChanged
        FirstInvestition.GetDoubleValue(m_anlage.FirstInvestition)
    End Sub

    Private Sub AfaPercent_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AfaPercent.TextChanged
        ' The depreciation percentage also recalculates the table.
        AfaPercent.GetDoubleValue(m_anlage.AfaPercent)
        UpdateZahlungsreihe()
    End Sub

    Private Sub FirstAbschreibung_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles FirstAbschreibung.TextChanged
        FirstAbschreibung.GetDoubleValue(m_anlage.FirstAbschreibung)
    End Sub

#Region "OnColumnChanged"
    ''' <summary>
    ''' The four editable grid columns; OnColumnChanged ignores changes to any other column,
    ''' matching names case-sensitively.
    ''' </summary>
    Private Shared inputcolumns() As String = New String() {"InvestitionManuell", "AbschreibungManuell", "Zuschreibung", "Abgaenge"}

    ''' <summary>
    ''' Pushes a user edit in one input column into the asset's period entry for the row's start
    ''' date, then refreshes the table through QuickUpdateZahlungsreihe. It is ignored while locked,
    ''' which keeps the programmatic assignments in the recalculation methods from looping back
    ''' here.
    ''' </summary>
    Public Sub OnColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        '--- #641, #1646, update single column when special columns change
        If Not (m_set = 0 And Array.IndexOf(inputcolumns, e.Column.ColumnName) >= 0) Then
            Return
        End If

        ' Commits the row at once, so the edit no longer counts as a pending change.
        e.Row.AcceptChanges()

        ' Column 0 is anfang, the key into the asset's per-period entries.
        Dim rowDate As DateTime = CType(e.Row(0), DateTime)
        Dim pa As PerPeriod = m_anlage(rowDate)
        ' For example, typing 500 into Zuschreibung gives dbl = 500, which the Select below stores
        ' as pa.zuschreibung.
        Dim dbl As Double = CType(e.Row(e.Column), Double)

        Select Case e.Column.ColumnName
            Case "InvestitionManuell"
                pa.investition = dbl
            Case "AbschreibungManuell"
                pa.abschreibung = dbl
            Case "Zuschreibung"
                pa.zuschreibung = dbl
            Case "Abgaenge"
                pa.abgaenge = dbl
        End Select

        QuickUpdateZahlungsreihe(e.Row, e.Column.ColumnName)
    End Sub

    ''' <summary>
    ''' Attached to dt2.ColumnChanging; takes no action.
    ''' </summary>
    Public Sub OnColumnChanging(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
    End Sub
#End Region

    ''' <summary>
    ''' Sets each caption from the current translator by fixed keys; the grid's column headers are
    ''' set in InitTableBilanz, so they change only when the table style is rebuilt.
    ''' </summary>
    Public Sub OnCultureChanged() Implements ICultureChanged.OnCultureChanged
        Dim transl As ILocalizeString = _CentralServices.Translator(Central.Instance)
        Label1.Text = transl.Item("VC.Bezeichnung")
        Label4.Text = transl.Item("VC.Anschaffungsdatum")
        DataGrid2.CaptionText = transl.Item("VC.ZahlungsreiheProBilanzperiodeEUR")
        ToolTip1.SetToolTip(ButtonDelete, transl.Item("VC.KreditLöschen"))
        Label5.Text = transl.Item("VC.Bilanzposition")
        GroupBox1.Text = transl.Item("VC.Investition")
        FirstInvestitionManuell.Text = transl.Item("VC.imAnschaffungsjahrManuell")
        Label7.Text = transl.Item("VC.ParameterUmsatzaenderung")
        Label6.Text = transl.Item("VC.Ersatzinvestitionsrate")
        RadioInvestition2.Text = transl.Item("VC.Investitionsregel")
        RadioInvestition1.Text = transl.Item("VC.Manuell")
        GroupBox2.Text = transl.Item("VC.Abschreibung")
        Label3.Text = transl.Item("VC.Prozentsatz")
        FirstAbschreibungManuell.Text = transl.Item("VC.imAnschaffungsjahrManuell")
        RadioAfa3.Text = transl.Item("VC.ProzentBuchwertAnfang")
        RadioAfa2.Text = transl.Item("VC.ProzentAHKPeriodenanfang")
        RadioAfa1.Text = transl.Item("VC.Manuell")
        Label2.Text = transl.Item("VC.AnschaffungsHerstellKosten")
        Label9.Text = transl.Item("VC.BuchwertAnschaffung")
    End Sub
End Class
