' A user control that edits one leasing contract and lists its payments per period with their
' present values. Setting Leasing copies the contract's fields into the input controls, and each
' control's change handler writes its value back into that same contract object and rebuilds the
' schedule table. Leasing must be set before any handler fires, and AnlageIntervalle before the
' schedule is built, because both are dereferenced without checks.
Imports norlebex.Divers
Imports Evdavik.Aggr

Public Class FormNormalLeasing
Inherits Evdavik.BaseCtrl.BaseControl
Implements Evdavik.ICultureChanged
  Protected dt2 As DataTable

  Protected m_leasing As NormalLeasing
  Protected m_intervalle As AnlageIntervalle

  Public Property AnlageIntervalle() As AnlageIntervalle
    Get
      Return m_intervalle
    End Get
    Set(ByVal Value As AnlageIntervalle)
      ' The clone is widened to include the leasing start only if a contract is already held;
      ' setting Leasing later does not widen it.
      m_intervalle = Value.Clone()
      If m_leasing IsNot Nothing Then
        m_intervalle.IncludeDate(m_leasing.LeasingBeginn)
      End If
    End Set
  End Property

  Public Property Leasing() As NormalLeasing
    Get
      ' The position is read back from the combo box on every get, so the combo box decides it;
      ' with no selection the contract gets an empty string.
      If Bilanzposition.SelectedIndex < 0 Then
        m_leasing.position = String.Empty
      Else
        m_leasing.position = CStr(Bilanzposition.SelectedValue)
      End If
      Return m_leasing
    End Get
    Set(ByVal Value As NormalLeasing)
      m_leasing = Value
      If m_leasing.position = String.Empty Then
        Bilanzposition.SelectedIndex = -1
      Else
        Bilanzposition.SelectedValue = m_leasing.position
      End If
      Bezeichnung.Text = m_leasing.bezeichnung
      DateTimeBegin.Value = m_leasing.LeasingBeginn
      Zinssatz.SetDoubleValue(m_leasing.zinssatz.Festzins)
      Leasingrate.SetDoubleValue(m_leasing.LeasingRateProJahr)
      ' The duration control counts from one day before the leasing start.
      LeasingDauer.StartReference = m_leasing.LeasingBeginn.Subtract(New TimeSpan(1, 0, 0, 0))
      LeasingDauer.Span = m_leasing.LeasingDauer
      ' Assigning the control values above can already raise change handlers; this call makes sure
      ' the table matches the whole new contract.
      UpdateZahlungsreihe()
    End Set
  End Property

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

    Evdavik.Basics.ResourceCulture.Handle(Me)

    ' The combo lists each key from ASSetup.GenericPositions as its value, with a
    ' culture-dependent label shown.
    Dim dtPos As New DataTable("Leasing")
    dtPos.Columns.Add(New DataColumn("value", GetType(String)))
    dtPos.Columns.Add(New DataColumn("display", GetType(String)))

    For Each key As String In ASSetup.GenericPositions
      Dim row As DataRow = dtPos.NewRow()
      row("value") = key
      row("display") = CulturePositionLabel.GetLabel(key)
      dtPos.Rows.Add(row)
    Next
    Bilanzposition.DataSource = dtPos
    Bilanzposition.ValueMember = "value"
    Bilanzposition.DisplayMember = "display"

    ' The table name must match ts5.MappingName, otherwise the column styles below are not
    ' applied.
    dt2 = New DataTable("bilanz")
    dt2.Columns.Add(New DataColumn("Periode", GetType(String)))
    dt2.Columns.Add(New DataColumn("Leasingrate", GetType(Double)))
    dt2.Columns.Add(New DataColumn("Barwert", GetType(Double)))

    Dim currencyFormat As String = "#,##0.00"

    Dim ts5 As New DataGridTableStyle()
    ts5.MappingName = "bilanz"


    Dim cs As DataGridTextBoxColumn

    cs = New DataGridTextBoxColumn()
    cs.MappingName = "Periode"
    cs.HeaderText = "Periode"
    cs.Width = 150
    cs.Alignment = HorizontalAlignment.Left
    ts5.GridColumnStyles.Add(cs)

    cs = New DataGridTextBoxColumn()
    cs.MappingName = "Leasingrate"
    cs.HeaderText = "Leasingrate"
    cs.Alignment = HorizontalAlignment.Right
    cs.Format = currencyFormat
    ts5.GridColumnStyles.Add(cs)

    cs = New DataGridTextBoxColumn()
    cs.MappingName = "Barwert"
    cs.HeaderText = "Barwert"
    cs.Alignment = HorizontalAlignment.Right
    cs.Format = currencyFormat
    ts5.GridColumnStyles.Add(cs)

    DataGrid1.TableStyles.Add(ts5)
    DataGrid1.DataSource = dt2
  End Sub

  Private Sub DateTimeBegin_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTimeBegin.ValueChanged
    m_leasing.LeasingBeginn = DateTimeBegin.Value
    UpdateZahlungsreihe()
  End Sub

  Private Sub Bezeichnung_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Bezeichnung.TextChanged
    m_leasing.bezeichnung = Bezeichnung.Text
  End Sub

  Private Sub ButtonDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click
    m_leasing.RequestDelete()
  End Sub

  Public Sub OnDurationChanged() Handles LeasingDauer.DurationChanged
    m_leasing.LeasingDauer = LeasingDauer.Span
    UpdateZahlungsreihe()
  End Sub

  Private Sub Zinssatz_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Zinssatz.TextChanged
    ' The table is rebuilt only when GetDoubleValue returns True; a refused entry leaves the stored value as it was.
    Dim v As Double
    If Zinssatz.GetDoubleValue(v) Then
      m_leasing.zinssatz.Festzins = v
      UpdateZahlungsreihe()
    End If
  End Sub

  ''' <summary>
  ''' This also handles DateTimeBegin.ValueChanged, so a date change runs both handlers and rebuilds
  ''' the table twice; only this one moves the duration's start reference.
  ''' </summary>
  Private Sub LeasingBeginn_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTimeBegin.ValueChanged
    m_leasing.LeasingBeginn = DateTimeBegin.Value
    LeasingDauer.StartReference = m_leasing.LeasingBeginn.Subtract(New TimeSpan(1, 0, 0, 0))
    UpdateZahlungsreihe()
  End Sub

  ''' <summary>
  ''' As with the interest rate, an entry that GetDoubleValue refuses leaves the stored rate and the
  ''' table unchanged.
  ''' </summary>
  Private Sub Leasingrate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Leasingrate.TextChanged
    Dim v As Double
    If Leasingrate.GetDoubleValue(v) Then
      m_leasing.LeasingRateProJahr = v
      UpdateZahlungsreihe()
    End If
  End Sub

  ''' <summary>
  ''' The first rows come from the balance-sheet intervals. After those run out, each further row is
  ''' the previous interval shifted by one year, until an interval starts after the leasing end
  ''' without containing it. The table is capped at 100 rows.
  ''' </summary>
  Private Sub UpdateZahlungsreihe()
    dt2.Clear()

    Dim i As Integer
    Dim intervall As Interval
    Dim row As DataRow

    Dim intLeasing As Interval = m_leasing.LeasingInterval
    Dim rate As Double = m_leasing.LeasingRateProJahr
    Dim barwert As Double = 1.0
    Dim zins As Double = m_leasing.zinssatz.Festzins
    Dim barwertSumme As Double = 0
    Dim intSchnitt As Interval

    For i = 0 To 99
      If i < m_intervalle.Bilanzintervalle.Length Then
        intervall = m_intervalle.Bilanzintervalle(i)
      Else
        intervall = intervall.Clone()
        intervall.AddYears(1)
        If Not intervall.Contains(intLeasing.ende) And intervall.anfang > intLeasing.ende Then
          Exit For
        End If
      End If

      row = dt2.NewRow()
      row("Periode") = String.Format("{0}-{1}", intervall.anfang.ToShortDateString(), intervall.ende.ToShortDateString())

      intSchnitt = intervall.Intersect(intLeasing)

      ' Periods that do not overlap the leasing interval still get a row, with zeros.
      If intSchnitt.Length.Days <= 0 Then
        row("Leasingrate") = 0
        row("Barwert") = 0
      Else
        ' The annual rate is prorated over the overlap and divided by the compounded factor.
        ' Example: rate 12000 and an overlap of 0.5 years give 6000. In the third row with
        ' Festzins 0.05 the factor is 1.1025, so the present value is about 5442.18.
        row("Leasingrate") = rate * intSchnitt.LengthInYears
        row("Barwert") = rate * intSchnitt.LengthInYears / barwert
      End If
      barwertSumme += CDbl(row("Barwert"))

      dt2.Rows.Add(row)

      ' The factor grows only after the row is written, so the first row is undiscounted and row i
      ' is divided by (1+zins)^i.
      zins = m_leasing.zinssatz.Festzins
      barwert *= (1 + zins)
    Next

    DataGrid1.Refresh()
    ' The total is the sum of the Barwert column over all rows.
    SummeBarwert.Text = barwertSumme.ToString("#,##0.00")
  End Sub
  ''' <summary>
  ''' Reloads the label and tooltip texts from the central translator by key.
  ''' </summary>
  Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
    With Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)
      Me.Label1.Text = .Item("VC.Bezeichnung")
      Me.Label4.Text = .Item("VC.LeasingBeginn")
      ToolTip1.SetToolTip(ButtonDelete, .Item("VC.KreditLöschen"))
      Me.Label5.Text = .Item("VC.Bilanzposition")

      Me.Label12.Text = .Item("VC.SummeBarwerte")
      Me.Label7.Text = .Item("VC.Zinssatz")
      Me.Label15.Text = .Item("VC.LeasingRateProJahr")
    End With
  End Sub
End Class
