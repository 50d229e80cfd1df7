' Edits one Anlage through form controls and a per-period grid. The anlage setter pushes the
' object's values into the controls and into dt2, the control event handlers write each change
' straight back, and the getter copies controls and grid rows into it again before returning it.
' dt2 holds one row per interval of AnlageIntervalle.Bilanzintervalle: UpdateZahlungsreihe
' rebuilds it from scratch, while OnColumnChanged stores one edited cell in its PerPeriod and
' QuickUpdateZahlungsreihe refreshes the other rows in place. The counter m_set is shared by all
' of these and suppresses rebuilds and cell handling while it is nonzero. AnlageIntervalle must be
' assigned before anlage, because the setter clones the stored original intervals.
Imports Evdavik
Imports Evdavik.BaseCtrl
Imports Evdavik.Services
Imports Evdavik.Formatting

Public Class FormAnlageGeneric
  Implements ICultureChanged
  ''' <summary>
  ''' Grid table named "bilanz". Its "anfang" column is the key that maps a row back to its
  ''' PerPeriod in m_anlage.
  ''' </summary>
  Protected dt2 As DataTable
  ''' <summary>
  ''' Column styles of the two editable manual columns, assigned each time InitTableBilanz runs.
  ''' </summary>
  Protected c_inv As DataGridTextBoxColumn
  Protected c_afa As DataGridTextBoxColumn
  Protected m_anlage As Anlage
  ''' <summary>
  ''' Working copy used for the grid: a clone of m_orgintervalle, widened by IncludeDate to the
  ''' Anlage's start date.
  ''' </summary>
  Protected m_intervalle As AnlageIntervalle
  ''' <summary>
  ''' Intervals exactly as passed in. They are kept so that each newly assigned Anlage is widened
  ''' from the same starting point.
  ''' </summary>
  Protected m_orgintervalle As AnlageIntervalle
  ''' <summary>
  ''' Maps the radio buttons to a value; check reads or selects the value of the checked button.
  ''' </summary>
  Protected m_afatyp As RadioCollection(Of Anlage.Abschreibungstyp)
  Protected m_investition As RadioCollection(Of Boolean)
  ''' <summary>
  ''' Passed to every AnlageIntervalle.Calculate call. It is set only through JJ.
  ''' </summary>
  Protected m_jj() As teldarel.data.Jahresabschluss
  ''' <summary>
  ''' Nesting depth of LockUpdate. While it is above zero, UpdateZahlungsreihe, OnColumnChanged and
  ''' QuickUpdateZahlungsreihe do nothing.
  ''' </summary>
  Protected m_set As Integer = 0

  Public Sub New()
    MyBase.New()
    InitializeComponent()
    ' Only the percentage format is set here. This constructor does not create dt2 or the radio
    ' collections, so they stay Nothing.
    AfaPercent.NumberFormat = CType(teldarel.common.currency.percentoneoptionaldigit, INumberConvertible(Of Double))
  End Sub

  Public Property AnlageIntervalle() As AnlageIntervalle
    Get
      Return m_intervalle
    End Get
    Set(ByVal Value As AnlageIntervalle)
      ' IncludeDate is applied to the clone, never to the object the caller passed in.
      m_orgintervalle = Value
      m_intervalle = Value.Clone
      If Not m_anlage Is Nothing Then
        m_intervalle.IncludeDate(m_anlage.anfang)
      End If
    End Set
  End Property

  Public Sub LockUpdate()
    ' Calls nest: after two LockUpdate calls, two UnlockUpdate calls are needed before a rebuild
    ' happens.
    m_set += 1
  End Sub
  Public Sub UnlockUpdate()
    m_set -= 1
    ' Only the call that brings the depth back to zero rebuilds the grid, so one rebuild covers
    ' all the changes made while locked.
    If m_set = 0 Then UpdateZahlungsreihe()
  End Sub
  Public WriteOnly Property JJ() As teldarel.data.Jahresabschluss()
    Set(ByVal Value As teldarel.data.Jahresabschluss())
      m_jj = Value
    End Set
  End Property
  Protected m_fi As norlebex.Risikofaktor.Faktoreninventar
  Public Property fi() As norlebex.Risikofaktor.Faktoreninventar
    Get
      Return m_fi
    End Get
    Set(ByVal Value As norlebex.Risikofaktor.Faktoreninventar)
      m_fi = Value
    End Set
  End Property

  Public Property anlage() As Anlage
    Get
      ' Copies every control into m_anlage, so the returned object also holds edits whose change
      ' handlers did not write them back.
      m_anlage.bezeichnung = Bezeichnung.Text
      Me.FirstInvestition.GetDoubleValue(m_anlage.FirstInvestition)
      Me.FirstAbschreibung.GetDoubleValue(m_anlage.FirstAbschreibung)
      Me.ParameterAfA.GetDoubleValue(m_anlage.InvestitionAfa)
      Me.ParameterUmsatz.GetDoubleValue(m_anlage.InvestitionUmsatz)
      Me.AfaPercent.GetDoubleValue(m_anlage.AfaPercent)
      m_anlage.FirstInvestitionManuell = Me.FirstInvestitionManuell.Checked
      m_anlage.FirstAbschreibungManuell = Me.FirstAbschreibungManuell.Checked
      m_anlage.investitionsregel = m_investition.check
      m_anlage.Abschreibung = m_afatyp.check
      ' Commits pending row edits before the rows are read.
      dt2.AcceptChanges()
      For Each row As DataRow In dt2.Rows
        Dim dt As Date = CType(row("anfang"), Date)
        Dim pp As PerPeriod = m_anlage.Item(dt)
        ' Lowercase names still resolve to "Abgaenge" and "Zuschreibung", because DataRow name
        ' lookup falls back to a case-insensitive match.
        pp.abgaenge = CType(row("abgaenge"), Double)
        pp.zuschreibung = CType(row("zuschreibung"), Double)
        pp.abschreibung = CType(row("AbschreibungManuell"), Double)
        pp.investition = CType(row("InvestitionManuell"), Double)
      Next
      ' The instrument sub-form is visible only when the form was built with bShowLeasing set, so
      ' it is skipped otherwise.
      If FormInstrumente1.Visible Then FormInstrumente1.GetData()
      Return m_anlage
    End Get
    Set(ByVal Value As Anlage)
      ' Held while the controls are filled, because assigning Checked and Text fires handlers that
      ' change m_anlage and raise Modified. Without the lock, each assignment would rebuild the
      ' grid.
      LockUpdate()
      If Not m_anlage Is Nothing Then
        ' Detaches from the previous Anlage so that its Modified events no longer rebuild this
        ' form's grid.
        RemoveHandler m_anlage.Modified, AddressOf OnModified
      End If
      m_anlage = Value
      Bezeichnung.Text = m_anlage.bezeichnung
      Me.DateTimeBegin.Text = m_anlage.anfang.ToShortDateString
      If Not m_anlage Is Nothing Then
        AddHandler m_anlage.Modified, AddressOf OnModified
      End If
      AHK.SetDoubleValue(m_anlage.AHKAnfang)
      FirstInvestition.SetDoubleValue(m_anlage.FirstInvestition)
      FirstAbschreibung.SetDoubleValue(m_anlage.FirstAbschreibung)
      ParameterAfA.SetDoubleValue(m_anlage.InvestitionAfa)
      ParameterUmsatz.SetDoubleValue(m_anlage.InvestitionUmsatz)
      AfaPercent.SetDoubleValue(m_anlage.AfaPercent)

      FirstInvestitionManuell.Checked = m_anlage.FirstInvestitionManuell
      FirstAbschreibungManuell.Checked = m_anlage.FirstAbschreibungManuell

      m_investition.check = m_anlage.investitionsregel
      m_afatyp.check = m_anlage.Abschreibung

      ' Re-clones from the original intervals so that IncludeDate uses the new Anlage's start
      ' date. If AnlageIntervalle was never assigned, the clone fails.
      AnlageIntervalle = Me.m_orgintervalle
      ' Clears the rows and rebuilds the column styles; the rows are filled by the UnlockUpdate
      ' that follows.
      InitTableBilanz()

      ' When no outer lock is held, the depth returns to zero here and UpdateZahlungsreihe fills
      ' the grid.
      UnlockUpdate()
      ' Needed because CheckedChanged fires only when a value actually changes, so the handlers
      ' alone could leave the panels in the wrong enabled state.
      UpdatePanels()

      ' Held again so OnColumnChanged does not rebuild the table while its rows are enumerated.
      LockUpdate()
      For Each row As DataRow In dt2.Rows
        Dim dt As Date = CType(row("anfang"), Date)
        Dim pp As PerPeriod = m_anlage.Item(dt)
        row("abgaenge") = pp.abgaenge
        row("zuschreibung") = pp.zuschreibung
        row("AbschreibungManuell") = pp.abschreibung
        row("InvestitionManuell") = pp.investition
      Next
      ' Returning to zero here runs UpdateZahlungsreihe a second time.
      UnlockUpdate()
      If FormInstrumente1.Visible Then FormInstrumente1.SetAnlage(m_anlage, Me.fi, Me.m_intervalle)
    End Set
  End Property

  ''' <summary>
  ''' Only this constructor prepares the radio collections and the dt2 schema that the anlage
  ''' property relies on.
  ''' </summary>
  Public Sub New(ByVal bShowLeasing As Boolean)
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()
    AfaPercent.NumberFormat = CType(teldarel.common.currency.percentoneoptionaldigit, INumberConvertible(Of Double))
    Evdavik.Basics.ResourceCulture.Handle(Me)

    m_afatyp = New RadioCollection(Of Anlage.Abschreibungstyp)
    m_afatyp.Add(RadioAfa1, Anlage.Abschreibungstyp.Manuell)
    m_afatyp.Add(RadioAfa2, Anlage.Abschreibungstyp.AHKAnfang)
    m_afatyp.Add(RadioAfa3, Anlage.Abschreibungstyp.BWAnfang)

    m_investition = New RadioCollection(Of Boolean)
    m_investition.Add(RadioInvestition1, False)
    m_investition.Add(RadioInvestition2, True)

    Me.dt2 = New DataTable("bilanz")
    ' Attached before any rows exist. It fires for every cell assignment, including those made by
    ' code, and OnColumnChanged filters these out.
    AddHandler dt2.ColumnChanged, AddressOf OnColumnChanged
    ' Must remain the first column, because OnColumnChanged reads the date as e.Row(0).
    dt2.Columns.Add(New DataColumn("anfang", GetType(Date)))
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

    Me.FormInstrumente1.Visible = bShowLeasing
  End Sub

  ''' <summary>
  ''' Binds dt2's default view to the grid with edits allowed and adding or deleting rows blocked.
  ''' "anfang" gets no column style and is therefore not shown. Only the four columns in
  ''' inputcolumns are left writable.
  ''' </summary>
  Private Sub InitTableBilanz()
    Const DOUBLEFORMAT As String = "#,##0.00"

    Dim l As ILocalizeString = _CentralServices.Translator(Central.Instance)
    dt2.Clear()
    Dim dv As DataView = dt2.DefaultView
    dv.AllowDelete = False
    dv.AllowEdit = True
    dv.AllowNew = False
    Me.DataGrid2.DataSource = dv
    Me.DataGrid2.TableStyles.Clear()
    Dim col As DataGridTextBoxColumn
    Dim ts As New DataGridTableStyle
    ' Must equal the DataTable name "bilanz", otherwise the grid ignores this style.
    ts.MappingName = "bilanz"

    col = New DataGridTextBoxColumn
    col.MappingName = "Periode"
    col.HeaderText = l("VC.Periode")
    col.Width = 140
    ts.GridColumnStyles.Add(col)

    col = New DataGridTextBoxColumn
    col.MappingName = "AHKAnfang"
    col.HeaderText = l("VC.AHKAnfang")
    col.Alignment = System.Windows.Forms.HorizontalAlignment.Right
    col.Format = DOUBLEFORMAT
    col.Width = 100
    col.ReadOnly = True
    ts.GridColumnStyles.Add(col)

    col = New DataGridTextBoxColumn
    col.MappingName = "BWAnfang"
    col.HeaderText = l("VC.BWAnfang")
    col.Alignment = System.Windows.Forms.HorizontalAlignment.Right
    col.Format = DOUBLEFORMAT
    col.Width = 100
    col.ReadOnly = True
    ts.GridColumnStyles.Add(col)

    c_inv = New DataGridTextBoxColumn
    c_inv.MappingName = "InvestitionManuell"
    c_inv.HeaderText = l("VC.InvestitionManuell")
    c_inv.Alignment = System.Windows.Forms.HorizontalAlignment.Right
    c_inv.Format = DOUBLEFORMAT
    c_inv.Width = 120
    ts.GridColumnStyles.Add(c_inv)

    col = New DataGridTextBoxColumn
    col.MappingName = "Investition"
    col.HeaderText = l("VC.Investition")
    col.Alignment = System.Windows.Forms.HorizontalAlignment.Right
    col.Format = DOUBLEFORMAT
    col.Width = 120
    col.ReadOnly = True
    ts.GridColumnStyles.Add(col)

    c_afa = New DataGridTextBoxColumn
    c_afa.MappingName = "AbschreibungManuell"
    c_afa.HeaderText = l("VC.AbschreibungManuell")
    c_afa.Alignment = System.Windows.Forms.HorizontalAlignment.Right
    c_afa.Format = DOUBLEFORMAT
    c_afa.Width = 120
    ts.GridColumnStyles.Add(c_afa)

    col = New DataGridTextBoxColumn
    col.MappingName = "Abschreibung"
    col.HeaderText = l("VC.Abschreibung")
    col.Alignment = System.Windows.Forms.HorizontalAlignment.Right
    col.Format = DOUBLEFORMAT
    col.Width = 120
    col.ReadOnly = True
    ts.GridColumnStyles.Add(col)

    col = New DataGridTextBoxColumn
    col.MappingName = "Zuschreibung"
    col.HeaderText = l("VC.Zuschreibung")
    col.Format = DOUBLEFORMAT
    col.Width = 100
    col.Alignment = System.Windows.Forms.HorizontalAlignment.Right
    ts.GridColumnStyles.Add(col)

    col = New DataGridTextBoxColumn
    col.MappingName = "Abgaenge"
    col.HeaderText = l("VC.Abgaenge")
    col.Format = DOUBLEFORMAT
    col.Width = 100
    col.Alignment = System.Windows.Forms.HorizontalAlignment.Right
    ts.GridColumnStyles.Add(col)

    col = New DataGridTextBoxColumn
    col.MappingName = "AHKEnde"
    col.HeaderText = l("VC.AHKEnde")
    col.Alignment = System.Windows.Forms.HorizontalAlignment.Right
    col.Format = DOUBLEFORMAT
    col.Width = 100
    col.ReadOnly = True
    ts.GridColumnStyles.Add(col)

    col = New DataGridTextBoxColumn
    col.MappingName = "BWEnde"
    col.HeaderText = l("VC.BWEnde")
    col.Alignment = System.Windows.Forms.HorizontalAlignment.Right
    col.Format = DOUBLEFORMAT
    col.Width = 100
    col.ReadOnly = True
    ' Row headers are hidden for the whole table style; this line does not act on the BWEnde
    ' column set up next to it.
    ts.RowHeadersVisible = False
    ts.GridColumnStyles.Add(col)
    Me.DataGrid2.TableStyles.Add(ts)
  End Sub

  Private Sub UpdateZahlungsreihe()
    ' Ignored while any lock is held; the final UnlockUpdate makes the call instead.
    If m_set <> 0 Then Return

    ' A full rebuild: every row is discarded and created again.
    dt2.Clear()
    Dim errors As New List(Of String)
    m_anlage.IsValid(errors)

    ' A single cad is passed to Calculate on every pass and read right after, so row i holds what
    ' cad contains after the (i+1)th call. For example, three intervals mean three calls and three
    ' rows.
    Dim cad As New ComputedAnlageData(m_anlage)

    Dim i As Integer
    For i = 0 To Me.AnlageIntervalle.Bilanzintervalle.Length - 1
      Dim intervall As Interval = Me.AnlageIntervalle.Bilanzintervalle(i)
      Dim dr As DataRow = dt2.NewRow()

      ' The label is "start-end", using short dates in the current culture.
      dr("Periode") = String.Format("{0}-{1}", intervall.anfang.ToShortDateString, intervall.ende.ToShortDateString)
      dr("anfang") = intervall.anfang
      Me.AnlageIntervalle.Calculate(cad, m_jj)
      Dim pp As PerPeriod = m_anlage.Item(intervall.anfang)

      dr("AHKAnfang") = cad.AHKAnfang
      dr("AHKEnde") = cad.AHKEnde
      dr("BWAnfang") = cad.BWAnfang
      dr("BWEnde") = cad.BWEnde
      dr("Abschreibung") = cad.Abschreibung
      dr("Investition") = cad.Investition
      ' These assignments also raise ColumnChanged, but the row is still Detached until Rows.Add,
      ' so OnColumnChanged ignores them.
      dr("InvestitionManuell") = pp.investition
      dr("AbschreibungManuell") = pp.abschreibung
      dr("Zuschreibung") = pp.zuschreibung
      dr("Abgaenge") = pp.abgaenge
      dt2.Rows.Add(dr)
    Next

    Me.DataGrid2.Refresh()
  End Sub

  Private Sub ButtonDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    m_anlage.RequestDelete()
  End Sub

  ''' <summary>
  ''' Rebuilds the grid after any change to the Anlage; while a lock is held, the call returns at
  ''' once.
  ''' </summary>
  Private Sub OnModified(ByVal sender As Anlage)
    Me.UpdateZahlungsreihe()
  End Sub

  Private Sub FirstInvestitionManuell_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FirstInvestitionManuell.CheckedChanged
    Me.FirstInvestition.Enabled = Me.FirstInvestitionManuell.Checked
    m_anlage.FirstInvestitionManuell = Me.FirstInvestitionManuell.Checked
  End Sub

  Private Sub FirstAbschreibungManuell_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FirstAbschreibungManuell.CheckedChanged
    Me.FirstAbschreibung.Enabled = Me.FirstAbschreibungManuell.Checked
    m_anlage.FirstAbschreibungManuell = Me.FirstAbschreibungManuell.Checked
  End Sub

  ''' <summary>
  ''' Switching between the two investment radios always changes RadioInvestition1, so the panel
  ''' toggle lives only in this handler.
  ''' </summary>
  Private Sub RadioInvestition1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioInvestition1.CheckedChanged
    Me.PanelInvestition.Enabled = Not Me.RadioInvestition1.Checked
    m_anlage.investitionsregel = m_investition.check
  End Sub

  ''' <summary>
  ''' The panel depends on RadioAfa1 alone; a switch between RadioAfa2 and RadioAfa3 leaves it as it
  ''' is.
  ''' </summary>
  Private Sub RadioAfa1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioAfa1.CheckedChanged
    Me.PanelAbschreibung.Enabled = Not Me.RadioAfa1.Checked
    m_anlage.Abschreibung = m_afatyp.check
  End Sub

  Private Sub UpdatePanels()
    Me.FirstInvestition.Enabled = Me.FirstInvestitionManuell.Checked
    Me.FirstAbschreibung.Enabled = Me.FirstAbschreibungManuell.Checked
    Me.PanelInvestition.Enabled = Not Me.RadioInvestition1.Checked
    Me.PanelAbschreibung.Enabled = Not Me.RadioAfa1.Checked
  End Sub

  Private Sub RadioInvestition2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioInvestition2.CheckedChanged
    m_anlage.investitionsregel = m_investition.check
  End Sub

  Private Sub RadioAfa2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioAfa2.CheckedChanged
    m_anlage.Abschreibung = m_afatyp.check
  End Sub

  Private Sub RadioAfa3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioAfa3.CheckedChanged
    m_anlage.Abschreibung = m_afatyp.check
  End Sub

  ''' <summary>
  ''' Runs on every keystroke, so m_anlage follows the text as it is typed.
  ''' </summary>
  Private Sub ParameterAfA_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ParameterAfA.TextChanged
    Me.ParameterAfA.GetDoubleValue(m_anlage.InvestitionAfa)
  End Sub

  Private Sub ParameterUmsatz_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ParameterUmsatz.TextChanged
    Me.ParameterUmsatz.GetDoubleValue(m_anlage.InvestitionUmsatz)
  End Sub

  Private Sub FirstInvestition_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FirstInvestition.TextChanged
    Me.FirstInvestition.GetDoubleValue(m_anlage.FirstInvestition)
  End Sub

  Private Sub AfaPercent_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AfaPercent.TextChanged
    Me.AfaPercent.GetDoubleValue(m_anlage.AfaPercent)
  End Sub

  Private Sub FirstAbschreibung_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FirstAbschreibung.TextChanged
    Me.FirstAbschreibung.GetDoubleValue(m_anlage.FirstAbschreibung)
  End Sub

  ''' <summary>
  ''' The grid columns the user may edit. These names must match the dt2 columns and the Select Case
  ''' cases in OnColumnChanged.
  ''' </summary>
  Private Shared inputcolumns() As String = {"InvestitionManuell", "AbschreibungManuell", "Zuschreibung", "Abgaenge"}
  ''' <summary>
  ''' Handles a user edit of an input cell. Cells written by code are skipped, either because m_set
  ''' is nonzero or because the row is not yet in the table.
  ''' </summary>
  Public Sub OnColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
    If m_set = 0 And Array.IndexOf(inputcolumns, e.Column.ColumnName) >= 0 And e.Row.RowState <> DataRowState.Detached Then
      ' Commits the row so that the edited value counts as current.
      e.Row.AcceptChanges()
      Dim dt As Date = CType(e.Row(0), Date)
      Dim pp As PerPeriod = m_anlage.item(dt)
      Dim iValue As Double = CType(e.Row(e.Column), Double)
      Select Case e.Column.ColumnName
        Case "InvestitionManuell"
          pp.investition = iValue
        Case "AbschreibungManuell"
          pp.abschreibung = iValue
        Case "Zuschreibung"
          pp.zuschreibung = iValue
        Case "Abgaenge"
          pp.abgaenge = iValue
      End Select
      ' Passes the edited cell along so the refresh does not overwrite the value the user is
      ' editing.
      QuickUpdateZahlungsreihe(e.Row, e.Column.ColumnName)
    End If
  End Sub
  ''' <summary>
  ''' Refreshes the editable and computed Investition/Abschreibung cells of the existing rows in
  ''' place, without clearing the table.
  ''' </summary>
  Private Sub QuickUpdateZahlungsreihe(ByVal skiprow As DataRow, ByVal skipcolumn As String)

    ' Returns when locked, or when the row count no longer matches the intervals, because then the
    ' index i would not line up with dt2.Rows(i).
    If m_set > 0 OrElse dt2.Rows.Count <> Me.AnlageIntervalle.Bilanzintervalle.Length Then Return
    ' Locked so that the cell writes below do not run OnColumnChanged again.
    LockUpdate()

    Dim cad As New ComputedAnlageData(m_anlage)
    Dim i As Integer
    For i = 0 To Me.AnlageIntervalle.Bilanzintervalle.Length - 1
      Me.AnlageIntervalle.Calculate(cad, m_jj)
      Dim pp As PerPeriod = m_anlage.Item(Me.AnlageIntervalle.Bilanzintervalle(i).anfang)
      Dim dr As DataRow = dt2.Rows(i)
      ' In the edited row, every input column except the edited one is rewritten from its
      ' PerPeriod.
      If dr Is skiprow Then
        If skipcolumn <> "InvestitionManuell" Then dr("InvestitionManuell") = pp.investition
        If skipcolumn <> "AbschreibungManuell" Then dr("AbschreibungManuell") = pp.abschreibung
        If skipcolumn <> "Zuschreibung" Then dr("Zuschreibung") = pp.zuschreibung
        If skipcolumn <> "Abgaenge" Then dr("Abgaenge") = pp.abgaenge
      Else
        dr("InvestitionManuell") = pp.investition
        dr("AbschreibungManuell") = pp.abschreibung
        dr("Zuschreibung") = pp.zuschreibung
        dr("Abgaenge") = pp.abgaenge
      End If
      ' Only these two computed columns are refreshed; AHK and BW values keep what the last full
      ' rebuild stored.
      dr("Abschreibung") = cad.Abschreibung
      dr("Investition") = cad.Investition
    Next
    ' The depth was zero on entry, so this call brings it back to zero and also runs the full
    ' UpdateZahlungsreihe.
    UnlockUpdate()
  End Sub


  ''' <summary>
  ''' Reapplies translated texts to labels and group boxes. Grid column headers are translated only
  ''' when InitTableBilanz runs again.
  ''' </summary>
  Public Sub OnCultureChanged() Implements ICultureChanged.OnCultureChanged
    Dim l As ILocalizeString = _CentralServices.Translator(Central.Instance)
    Me.Label1.Text = l("VC.Bezeichnung")
    Me.Label4.Text = l("VC.Anschaffungsdatum")
    Me.DataGrid2.CaptionText = l("VC.ZahlungsreiheProBilanzperiodeEUR")
    Me.GroupBox1.Text = l("VC.Investition")
    Me.FirstInvestitionManuell.Text = l("VC.imAnschaffungsjahrManuell")
    Me.Label7.Text = l("VC.ParameterUmsatzaenderung")
    Me.Label6.Text = l("VC.Ersatzinvestitionsrate")
    Me.RadioInvestition2.Text = l("VC.Investitionsregel")
    Me.RadioInvestition1.Text = l("VC.Manuell")
    Me.GroupBox2.Text = l("VC.Abschreibung")
    Me.Label3.Text = l("VC.Prozentsatz")
    Me.FirstAbschreibungManuell.Text = l("VC.imAnschaffungsjahrManuell")
    Me.RadioAfa3.Text = l("VC.ProzentBuchwertAnfang")
    Me.RadioAfa2.Text = l("VC.ProzentAHKPeriodenanfang")
    Me.RadioAfa1.Text = l("VC.Manuell")
    Me.Label2.Text = l("VC.AnschaffungskostenBuchwert")

  End Sub
End Class
