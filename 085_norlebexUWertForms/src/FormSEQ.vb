' Edits four values of a UnternehmenswertParameter object held by reference. SetData must run
' first: it stores that object, loads its values into the input fields and shows the currency
' unit. After that, each field's ValueValidated handler writes the new value straight back into
' the object.
Imports Evdavik
Imports Evdavik.Basics
Imports Evdavik.Formatting
Imports Evdavik.Services

Partial Public Class FormSEQ
    Inherits UserControl
    Implements ICultureChanged

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ResourceCulture.Handle(Me)
        ' The transparent background style must be enabled before BackColor is set to
        ' Color.Transparent; otherwise WinForms throws.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.BackColor = Color.Transparent
    End Sub

    Private uw As UnternehmenswertParameter
    Private currency As INumberConvertible(Of Double)

    Public Sub SetData(ByVal uw As UnternehmenswertParameter, ByVal cur As INumberConvertible(Of Double))
        Me.uw = uw
        currency = cur

        ' Only SA is given the currency as its number format.
        SA.NumberFormat = cur
        SA.SetDoubleValue(uw.Sicherheitsabschlag)
        SAF1.SetDoubleValue(uw.SAF1) : SAF2.SetDoubleValue(uw.SAF2) : SAF3.SetDoubleValue(uw.SAF3)
        Me.cur.Text = cur.unit
    End Sub

    ''' <summary>
    ''' Relies on SetData having run, since uw stays Nothing until then.
    ''' </summary>
    Private Sub SAF3_ValueValidated(ByVal newvalue As Double) Handles SAF3.ValueValidated
        uw.SAF3 = newvalue
    End Sub

    Private Sub SAF2_ValueValidated(ByVal newvalue As Double) Handles SAF2.ValueValidated
        uw.SAF2 = newvalue
    End Sub

    Private Sub SAF1_ValueValidated(ByVal newvalue As Double) Handles SAF1.ValueValidated
        uw.SAF1 = newvalue
    End Sub

    Private Sub SA_ValueValidated(ByVal newvalue As Double) Handles SA.ValueValidated
        uw.Sicherheitsabschlag = newvalue
    End Sub

    Public Sub OnCultureChanged() Implements ICultureChanged.OnCultureChanged
        With _CentralServices.Translator(Central.Instance)
            GroupBox1.Text = .Item("VC.Sicherheitsäquivalenzverfahren")
            Label2.Text = .Item("VC.Sicherheitsabschlag(Subtraktion)")
            Label3.Text = .Item("VC.SicherheitsabschlagVomFreienCashflow")
            Label4.Text = .Item("VC.SicherheitsabschlagVomUmsatz")
            Label5.Text = .Item("VC.SicherheitsabschlagVomEigenkapitalbedarf")
        End With
    End Sub
End Class
