' Shows four values from each of three arrays (RP, EK, FK) held by a DCFKapitalkostensaetze
' object, and writes edits back into that object. SetData stores the object and fills the twelve
' input controls. Each control's ValueValidated handler then writes to its matching array slot, so
' SetData must run before any edit is validated. OnCultureChanged reloads the caption texts from
' the central translator, and the constructor sets the number formats.
Imports teldarel.unsafe.core
Imports teldarel.common
Imports Evdavik
Imports Evdavik.BaseCtrl
Imports Evdavik.Basics

Public Class BoxKapitalkosten
    Implements ICultureChanged
    ''' <summary>
    ''' Holds the object last passed to SetData; every handler writes through this reference, and it
    ''' is Nothing until SetData runs.
    ''' </summary>
    Protected kk As DCFKapitalkostensaetze

    ''' <summary>
    ''' Controls numbered 1 to 4 map to array indices 0 to 3, so RP3 shows kk.RP(2); each array
    ''' needs at least four elements.
    ''' </summary>
    Public Sub SetData(kk As DCFKapitalkostensaetze)
        Me.kk = kk
        RP1.SetDoubleValue(kk.RP(0))
        RP2.SetDoubleValue(kk.RP(1))
        RP3.SetDoubleValue(kk.RP(2))
        RP4.SetDoubleValue(kk.RP(3))
        EK1.SetDoubleValue(kk.EK(0))
        EK2.SetDoubleValue(kk.EK(1))
        EK3.SetDoubleValue(kk.EK(2))
        EK4.SetDoubleValue(kk.EK(3))
        FK1.SetDoubleValue(kk.FK(0))
        FK2.SetDoubleValue(kk.FK(1))
        FK3.SetDoubleValue(kk.FK(2))
        FK4.SetDoubleValue(kk.FK(3))
    End Sub

    ''' <summary>
    ''' The RP handlers pass the array slot to the control's GetDoubleValue instead of assigning
    ''' newvalue as the EK and FK handlers do.
    ''' </summary>
    Private Sub RP1_ValueValidated(ByVal newvalue As Double) Handles RP1.ValueValidated
        RP1.GetDoubleValue(kk.RP(0))
    End Sub

    Private Sub RP2_ValueValidated(ByVal newvalue As Double) Handles RP2.ValueValidated
        RP2.GetDoubleValue(kk.RP(1))
    End Sub

    Private Sub RP3_ValueValidated(ByVal newvalue As Double) Handles RP3.ValueValidated
        RP3.GetDoubleValue(kk.RP(2))
    End Sub

    Private Sub RP4_ValueValidated(ByVal newvalue As Double) Handles RP4.ValueValidated
        RP4.GetDoubleValue(kk.RP(3))
    End Sub

    ''' <summary>
    ''' Stores the validated value directly, so entering 0.4 in EK1 sets kk.EK(0) to 0.4.
    ''' </summary>
    Private Sub EK1_ValueValidated(ByVal newvalue As Double) Handles EK1.ValueValidated
        kk.EK(0) = newvalue
    End Sub

    Private Sub EK2_ValueValidated(ByVal newvalue As Double) Handles EK2.ValueValidated
        kk.EK(1) = newvalue
    End Sub

    Private Sub EK3_ValueValidated(ByVal newvalue As Double) Handles EK3.ValueValidated
        kk.EK(2) = newvalue
    End Sub

    Private Sub EK4_ValueValidated(ByVal newvalue As Double) Handles EK4.ValueValidated
        kk.EK(3) = newvalue
    End Sub

    Private Sub FK1_ValueValidated(ByVal newvalue As Double) Handles FK1.ValueValidated
        kk.FK(0) = newvalue
    End Sub

    Private Sub FK2_ValueValidated(ByVal newvalue As Double) Handles FK2.ValueValidated
        kk.FK(1) = newvalue
    End Sub

    Private Sub FK3_ValueValidated(ByVal newvalue As Double) Handles FK3.ValueValidated
        kk.FK(2) = newvalue
    End Sub

    Private Sub FK4_ValueValidated(ByVal newvalue As Double) Handles FK4.ValueValidated
        kk.FK(3) = newvalue
    End Sub

    ''' <summary>
    ''' Fetches the translator on each call, so the captions follow whichever language is active
    ''' when the notification arrives.
    ''' </summary>
    Public Sub OnCultureChanged() Implements ICultureChanged.OnCultureChanged
        Dim tr As ILocalizeString = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)
        Kapitalkostensaetze.Text = tr("VC.KapitalkostensätzeFürDcfAnsatz")
        Label36.Text = tr("VC.Risikoprämie(Beta)")
        Label33.Text = tr("VC.Risikoprämie(Sigma)")
        Label34.Text = tr("VC.Risikoprämie(PD)")
        Label35.Text = tr("VC.Risikoprämie(1)")
        Label28.Text = tr("VC.FaktorgewichtFremdkapitalkosten")
        Label32.Text = tr("VC.FaktorgewichtEigenkapitalkosten")
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ResourceCulture.Handle(Me)
        ' Only the EK and FK controls get the unitless format; the RP controls keep the format
        ' they already have.
        EK1.NumberFormat = currency.unitless
        EK2.NumberFormat = currency.unitless
        EK3.NumberFormat = currency.unitless
        EK4.NumberFormat = currency.unitless
        FK1.NumberFormat = currency.unitless
        FK2.NumberFormat = currency.unitless
        FK3.NumberFormat = currency.unitless
        FK4.NumberFormat = currency.unitless
    End Sub
End Class
