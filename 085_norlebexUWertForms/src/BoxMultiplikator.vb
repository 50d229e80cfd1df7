' Edits a MultiplikatorAnsatz in place: SetData copies its six multipliers, the ZDGMax percentage
' and the chosen year into the input controls. Each control's ValueValidated handler then writes
' the edited value straight back to that same object. SetData must run before any edit, since
' every handler writes through the uw field it sets. Label texts come from the translator whenever
' the culture changes.
Imports Evdavik
Imports Evdavik.Formatting

Public Class BoxMultiplikator
    Inherits UserControl
    Implements ICultureChanged

    Public Sub New()
        InitializeComponent()
        Evdavik.Basics.ResourceCulture.Handle(Me)
        ' ZDGMax shows a percentage with at most one optional decimal; the other inputs are not
        ' formatted here.
        ZDGMax.NumberFormat = teldarel.common.currency.percentoneoptionaldigit
    End Sub

    ''' <summary>
    ''' Shared by SetData and every handler; Nothing until SetData runs.
    ''' </summary>
    Protected uw As MultiplikatorAnsatz

    Public Sub SetData(ByVal istjahre As teldarel.data.IJahresabschluesse, ByVal planjahre As teldarel.data.IJahresabschluesse, ByVal uw As MultiplikatorAnsatz)
        Me.uw = uw
        MUmsatz.SetDoubleValue(uw.MUmsatz)
        MEBIT.SetDoubleValue(uw.MEBIT)
        MCashFlow.SetDoubleValue(uw.MCashFlow)
        MGewinnNachSteuern.SetDoubleValue(uw.MGewinnNachSteuern)
        MEigenkapital.SetDoubleValue(uw.MEigenkapital)
        MNettoVerb.SetDoubleValue(uw.MNettoVerb)
        ZDGMax.SetDoubleValue(uw.ZDGMax)

        CmbJahr.Items.Clear()
        ' The list starts at the last actual year's end date and adds one entry per plan year,
        ' each a year later; three plan years give that date and its next two anniversaries.
        Dim year As Date = istjahre.letzter().enddate
        For i As Integer = 0 To planjahre.Length - 1
            CmbJahr.Items.Add(year.ToShortDateString)
            year = year.AddYears(1)
        Next
        ' uw.Year indexes this list, so it must lie between -1 and planjahre.Length - 1 or the
        ' assignment throws.
        CmbJahr.SelectedIndex = uw.Year

    End Sub

    Private Sub MUmsatz_ValueValidated(ByVal newvalue As Double) Handles MUmsatz.ValueValidated
        uw.MUmsatz = newvalue
    End Sub
    Private Sub MEBIT_ValueValidated(ByVal newvalue As Double) Handles MEBIT.ValueValidated
        uw.MEBIT = newvalue
    End Sub
    Private Sub MCashFlow_ValueValidated(ByVal newvalue As Double) Handles MCashFlow.ValueValidated
        uw.MCashFlow = newvalue
    End Sub
    Private Sub MGewinnNachSteuern_ValueValidated(ByVal newvalue As Double) Handles MGewinnNachSteuern.ValueValidated
        uw.MGewinnNachSteuern = newvalue
    End Sub
    Private Sub MEigenkapital_ValueValidated(ByVal newvalue As Double) Handles MEigenkapital.ValueValidated
        uw.MEigenkapital = newvalue
    End Sub
    Private Sub MNettoVerb_ValueValidated(ByVal newvalue As Double) Handles MNettoVerb.ValueValidated
        uw.MNettoVerb = newvalue
    End Sub

    ''' <summary>
    ''' Setzt die Beschriftung der Kontrolle in die gewuenschte Sprache.
    ''' </summary>
    Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
        Dim i As ILocalizeString = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)

        Multiplikatoransatz.Text = i("VC.MultiplikatorAnsatz")
        Label25.Text = i("VC.UmsatzMultiplikator")
        Label27.Text = i("VC.EBITMultiplikator")
        Label22.Text = i("VC.NettoVerbindlichkeiten")
        Label31.Text = i("VC.CashFlowMultiplikator")
        Label30.Text = i("VC.GewinnNachSteuernMultiplikator")
        Label29.Text = i("VC.BilanziellesEigenkapitalMultiplikator")

    End Sub

    Private Sub ZDGMax_ValueValidated(ByVal newvalue As Double) Handles ZDGMax.ValueValidated
        uw.ZDGMax = newvalue
    End Sub

    Private Sub CmbJahr_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbJahr.SelectedIndexChanged
        ' Stores the list position, not a year; -1 means no selection.
        uw.Year = CmbJahr.SelectedIndex
    End Sub

End Class
