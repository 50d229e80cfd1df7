' Edits a UnternehmenswertParameter in place. SetData binds the object and fills both period
' lists, and each control handler then writes its value straight back to it. Both lists begin with
' a "TV" entry before the years, so a stored period is always the list index minus one, with TV
' stored as -1.
Imports Evdavik.BaseCtrl

Public Class BoxVariationskoeffizient
    ' Uwert_Varko
    Protected uw As UnternehmenswertParameter
    Protected rb As RadioCollection(Of Boolean)

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        rb = New RadioCollection(Of Boolean)
        rb.add(Me.RadioHochrechnung, False)
        rb.add(Me.RadioDetailrechnung, True)
        ' Clicked writes through uw, which only SetData assigns.
        AddHandler rb.clicked, AddressOf Clicked

        Dim lg = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)

        Me.GroupBox1.Text = lg(Me.GroupBox1.Text)
        Me.Label16.Text = lg(Me.Label16.Text)
        Me.Label39.Text = lg(Me.Label39.Text)
        Me.RadioHochrechnung.Text = lg(Me.RadioHochrechnung.Text)
        Me.RadioDetailrechnung.Text = lg(Me.RadioDetailrechnung.Text)
        Me.lblUwertVarkoefFirstJahr.Text = lg(Me.lblUwertVarkoefFirstJahr.Text)
    End Sub

    Private Sub Clicked()
        uw.DetailRechnung = rb.check
    End Sub

    Public Sub SetData(uw As UnternehmenswertParameter, pl As Date, length As Integer)
        Me.uw = uw
        Me.ReprPeriod.Items.Clear()
        Me.ReprPeriod.Items.Add("TV")
        ' For example, pl in 2024 and length 3 gives TV, 2024, 2025, 2026. A length of 0 leaves
        ' only TV.
        For idx = 0 To length - 1
            Me.ReprPeriod.Items.Add((pl.AddYears(idx).Year).ToString())
        Next
        Me.FirstRiskPeriod.Items.Clear()
        Me.FirstRiskPeriod.Items.Add("TV")
        For idx = 0 To length - 1
            Me.FirstRiskPeriod.Items.Add(pl.AddYears(idx).Year.ToString())
        Next

        Me.Inflation.SetDoubleValue(uw.inflationsrate)
        ' A stored -1 selects TV at index 0. Setting SelectedIndex raises the change handlers,
        ' which write the same value back.
        Me.ReprPeriod.SelectedIndex = uw.representativePeriod + 1
        Me.FirstRiskPeriod.SelectedIndex = uw.FirstRiskPeriod + 1
        ' Detail calculation is the True choice. Choosing it makes the radio handlers hide the
        ' first-risk-year controls.
        Me.rb.check = uw.DetailRechnung
    End Sub

    Private Sub Inflation_ValueChanged(newvalue As Double) Handles Inflation.ValueChanged
        Me.Inflation.GetDoubleValue(uw.inflationsrate)
    End Sub


    Private Sub Period_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ReprPeriod.SelectedIndexChanged
        ' Index 0 (TV) stores -1, and index 1 stores 0, the year of pl.
        uw.representativePeriod = Me.ReprPeriod.SelectedIndex - 1
    End Sub

    Private Sub FirstPeriod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FirstRiskPeriod.SelectedIndexChanged
        uw.FirstRiskPeriod = Me.FirstRiskPeriod.SelectedIndex - 1
    End Sub

    Private Sub RadioHochrechnung_CheckedChanged(sender As Object, e As EventArgs) Handles RadioHochrechnung.CheckedChanged
        lblUwertVarkoefFirstJahr.Visible = True
        FirstRiskPeriod.Visible = True
    End Sub

    Private Sub RadioDetailrechnung_CheckedChanged(sender As Object, e As EventArgs) Handles RadioDetailrechnung.CheckedChanged
        lblUwertVarkoefFirstJahr.Visible = False
        FirstRiskPeriod.Visible = False
    End Sub
End Class
