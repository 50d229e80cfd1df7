' Edits one leasing contract and shows its payments per balance period as a present-value table.
' SetData takes the contract, asset, period set and factor inventory, fills the input controls
' while m_set holds the change handlers back, then builds the grid style and fills the table. Each
' handler writes the edited value back into the contract and rebuilds the table through
' UpdateZahlungsreihe, while GetData copies every control back at once. SetData has to be called
' first, since the other members use the fields it sets.
Imports System.Windows.Forms
Imports System.Data
Imports Evdavik

Public Class FormLeasing
	Implements Evdavik.ICultureChanged

	Public Sub New()
		MyBase.New()

		'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
		InitializeComponent()

		'Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu

		Evdavik.Basics.ResourceCulture.Handle(Me)
		Zinssatz.ErrorProvider = ErrorProvider1

		'Bilanzierungstabelle neu aufbauen
		dt2 = New DataTable("bilanz")
		' These column names must match the MappingName values in InitTableBilanz and the keys
		' written in UpdateZahlungsreihe.
		dt2.Columns.Add(New DataColumn("Periode", GetType(String)))
		dt2.Columns.Add(New DataColumn("Leasingrate", GetType(Double)))
		dt2.Columns.Add(New DataColumn("Barwert", GetType(Double)))

		' Both duration controls share one handler, which copies both spans back whichever one
		' changed.
		AddHandler NutzungsDauer.DurationChanged, AddressOf OnDurationChanged
		AddHandler LeasingDauer.DurationChanged, AddressOf OnDurationChanged
	End Sub

	Protected dt2 As DataTable

	Protected m_leasing As Leasing
	Protected m_anlage As Anlage
	Protected m_intervalle As AnlageIntervalle
	Protected m_fi As norlebex.Risikofaktor.Faktoreninventar

	Public Sub SetData(ByVal l As Leasing, ByVal a As Anlage, ByVal fi As Risikofaktor.Faktoreninventar, ByVal int As AnlageIntervalle)
		' Unhooks the previous contract's rate first, so that replacing the contract leaves only
		' the new one triggering recalculation in this form.
		If Not m_leasing Is Nothing Then
			RemoveHandler m_leasing.zinssatz.PropertyChanged, AddressOf Me.OnZinsModified
		End If
		m_leasing = l
		If Not m_leasing Is Nothing Then
			AddHandler m_leasing.zinssatz.PropertyChanged, AddressOf Me.OnZinsModified
		End If
		m_anlage = a
		m_intervalle = int
		m_fi = fi
		' While m_set is True the change handlers do nothing, so filling the controls below does
		' not write half-loaded values back or recalculate once per field.
		m_set = True

		Bezeichnung.Text = l.bezeichnung
		LeasingAnteil.SetDoubleValue(l.LeasingAnteil)
		LeasingBeginn.Value = l.LeasingBeginn
		LeasingDauer.StartReference = l.LeasingBeginn
		LeasingDauer.Span = l.LeasingDauer
		NutzungsDauer.StartReference = l.LeasingBeginn
		NutzungsDauer.Span = l.Nutzungsdauer

		l.zinssatz.Varzins = "FIX"
		Zinssatz.SetDoubleValue(l.zinssatz.Festzins)
		Restwert.SetDoubleValue(l.restwert)
		Verkehrswert.SetDoubleValue(l.verkehrswert)

		m_set = False

		' The grid style is set up before the first fill, and the table is filled only after m_set
		' is cleared.
		InitTableBilanz()
		UpdateZahlungsreihe()
	End Sub

	Public Sub GetData()
		m_leasing.bezeichnung = Bezeichnung.Text
		LeasingAnteil.GetDoubleValue(m_leasing.LeasingAnteil)
		m_leasing.LeasingBeginn = LeasingBeginn.Value
		m_leasing.LeasingDauer = LeasingDauer.Span
		m_leasing.Nutzungsdauer = NutzungsDauer.Span
		Zinssatz.GetDoubleValue(m_leasing.zinssatz.Festzins)
		Restwert.GetDoubleValue(m_leasing.restwert)
		Verkehrswert.GetDoubleValue(m_leasing.verkehrswert)
	End Sub

	Public ReadOnly Property Leasing() As Leasing
		Get
			Return m_leasing
		End Get
	End Property

	Private Sub InitTableBilanz()
		Dim dateFmt As String = "#,##0.00"
		dt2.Clear()

		Dim dv As DataView = dt2.DefaultView
		dv.AllowDelete = False
		dv.AllowEdit = False
		dv.AllowNew = False
		DataGrid1.DataSource = dv
		DataGrid1.TableStyles.Clear()

		Dim ts As New DataGridTableStyle()
		ts.MappingName = "bilanz"
		Dim ts1 As New DataGridTextBoxColumn()
		ts1.MappingName = "Periode"
		ts1.HeaderText = "Periode"
		ts1.Width = 130
		ts1.ReadOnly = True
		ts.GridColumnStyles.Add(ts1)
		ts1 = New DataGridTextBoxColumn()
		ts1.MappingName = "Leasingrate"
		ts1.HeaderText = "Leasing-Rate"
		ts1.Alignment = HorizontalAlignment.Right
		ts1.Format = dateFmt
		ts1.Width = 90
		ts1.ReadOnly = True
		ts.GridColumnStyles.Add(ts1)
		ts1 = New DataGridTextBoxColumn
		ts1.MappingName = "Barwert"
		ts1.HeaderText = "Barwert"
		ts1.Alignment = HorizontalAlignment.Right
		ts1.Format = dateFmt
		ts1.Width = 90
		ts1.ReadOnly = True
		ts.GridColumnStyles.Add(ts1)
		ts.RowHeadersVisible = False
		DataGrid1.TableStyles.Add(ts)
	End Sub

	Private Sub UpdateZahlungsreihe()
		dt2.Clear()

		Dim errlist As New List(Of String)
		m_anlage.IsValid(errlist)

		Dim zeile As DataRow
		Dim i As Int32
		Dim intervall As Interval = Nothing
		Dim lint As Interval = m_leasing.LeasingInterval

		' Row amounts are this yearly rate scaled by the years of overlap, so a half-year overlap
		' at 1200 per year gives 600.
		Dim leasingrate As Double = m_leasing.LeasingrateProJahr(m_anlage.AHKAnfang)
		Dim zins As Double
		' Divisor for discounting: it starts at 1 and is multiplied by (1 + rate) after each row,
		' so row i is divided by the product of the first i rates. At a fixed 5 percent a 1200
		' payment shows 1200 in row 0 and about 1142.86 in row 1.
		Dim barwert As Double = 1.0R
		Dim schnitt As Interval
		Dim summe As Double = 0.0R
		Dim isleasingende As Boolean = False

		' At most 100 rows. Past the given balance periods, the last period is cloned and moved on
		' by one year, and the loop stops once a period starts after the lease end.
		For i = 0 To 99
			If i < m_intervalle.Bilanzintervalle.Length Then
				intervall = m_intervalle.Bilanzintervalle(i)
			Else
				' Tested on the previous period before it is moved on, so the flag marks the row
				' after the period that contains the lease end.
				isleasingende = intervall.Contains(lint.ende)
				intervall = intervall.Clone
				intervall.AddYears(1)
				If Not isleasingende And intervall.anfang > lint.ende Then Exit For
			End If

			zeile = Me.dt2.NewRow()
			zeile("Periode") = String.Format("{0}-{1}", _
			  intervall.anfang.ToShortDateString, _
			  intervall.ende.ToShortDateString)

			schnitt = intervall.Intersect(lint)
			' A period without overlap with the lease gets zero for both rate and present value.
			If schnitt.Length.Days <= 0 Then
				zeile("Leasingrate") = 0
				zeile("Barwert") = 0
			Else
				zeile("Leasingrate") = leasingrate * schnitt.LengthInYears
				zeile("Barwert") = (leasingrate * schnitt.LengthInYears) / barwert
			End If

			' The period after the one holding the lease end carries the residual value in place
			' of the rate, both inside the given periods (index of the end year plus one) and in
			' the added yearly rows.
			If isleasingende Or i = Me.m_intervalle.DateToYear(lint.ende).index + 1 Then
				zeile("Leasingrate") = m_leasing.restwert
				zeile("Barwert") = m_leasing.restwert / barwert
			End If
			summe += CDbl(zeile("Barwert"))

			Me.dt2.Rows.Add(zeile)

			' The rate found here discounts the next row, not the current one.
			If m_leasing.zinssatz.IsFixZins Then
				zins = m_leasing.zinssatz.Festzins
			Else
				' A variable rate is the inventory's expected value for step i, times Factor, plus
				' the margin.
				zins = Me.m_fi(m_leasing.zinssatz.Varzins).Erwartungswert(i) * m_leasing.zinssatz.Factor + m_leasing.zinssatz.marge
			End If
			barwert *= (1 + zins)
		Next
		DataGrid1.Refresh()

		' The total uses the same number format as the grid columns.
		SummeBarwert.Text = summe.ToString("#,##0.00")
	End Sub

	Protected m_set As Boolean

	''' <summary>
	''' Recalculates only when GetDoubleValue reports success, so text that cannot be read as a
	''' number leaves the table unchanged.
	''' </summary>
	Private Sub LeasingAnteil_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LeasingAnteil.TextChanged
		If Not m_set Then
			If LeasingAnteil.GetDoubleValue(m_leasing.LeasingAnteil) Then
				UpdateZahlungsreihe()
			End If
		End If
	End Sub

	Private Sub Restwert_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Restwert.TextChanged
		If Not m_set Then
			If Restwert.GetDoubleValue(m_leasing.restwert) Then
				UpdateZahlungsreihe()
			End If
		End If
	End Sub

	Private Sub Verkehrswert_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Verkehrswert.TextChanged
		If Not m_set Then
			If Verkehrswert.GetDoubleValue(m_leasing.verkehrswert) Then
				UpdateZahlungsreihe()
			End If
		End If
	End Sub

	Public Sub OnZinsModified(ByVal zins As Object, ByVal args As System.ComponentModel.PropertyChangedEventArgs)
		If Not m_set Then
			UpdateZahlungsreihe()
		End If
	End Sub

	''' <summary>
	''' Takes no arguments and is attached to the DurationChanged events of both duration controls
	''' in the constructor.
	''' </summary>
	Public Sub OnDurationChanged()
		If Not m_set Then
			m_leasing.LeasingDauer = LeasingDauer.Span
			m_leasing.Nutzungsdauer = NutzungsDauer.Span
			UpdateZahlungsreihe()
		End If
	End Sub

	Private Sub ButtonDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDelete.Click
		m_leasing.OnDeleteRequested()
	End Sub


	Private Sub Zinssatz_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Zinssatz.TextChanged
		If Not m_set Then
			If Zinssatz.GetDoubleValue(m_leasing.zinssatz.Festzins) Then
				UpdateZahlungsreihe()
			End If
		End If
	End Sub

	''' <summary>
	''' A new start date also moves the start reference of both duration controls, so their spans
	''' are measured from the new lease start.
	''' </summary>
	Private Sub LeasingBeginn_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LeasingBeginn.ValueChanged
		If Not m_set Then
			m_leasing.LeasingBeginn = LeasingBeginn.Value
			Me.LeasingDauer.StartReference = m_leasing.LeasingBeginn
			Me.NutzungsDauer.StartReference = m_leasing.LeasingBeginn
			UpdateZahlungsreihe()
		End If
	End Sub

	''' <summary>
	''' Called through the registration made by ResourceCulture.Handle in the constructor, and
	''' reloads the label texts from the central translator.
	''' </summary>
	Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
		With Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)
			Label1.Text = .Item("VC.Bezeichnung")
			Label2.Text = .Item("VC.LeasingAnteil")
			Label3.Text = .Item("VC.LeasingBeginn")
			Label4.Text = .Item("VC.LeasingDauer")
			Label5.Text = .Item("VC.VerkehrswertLeasingBeginn")
			Label6.Text = .Item("VC.BetriebsgewoehnlicheNutzung")
			Label7.Text = .Item("VC.Zinssatz")
			Label8.Text = .Item("VC.Restwert")
			Label12.Text = .Item("VC.SummeBarwerte")
		End With
	End Sub

End Class
