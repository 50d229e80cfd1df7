' A form control that edits the stock-market value and the risk/return chart axis choices of a
' UnternehmenswertParameter, and relabels itself when the culture changes. SetData stores the
' parameter object before filling the controls, so the change handlers that write edits back into
' it find it set.
Imports Evdavik.Basics
Imports Evdavik.BaseCtrl
Imports Evdavik.Formatting

Public Class BoxRisikoRendite
    Implements Evdavik.ICultureChanged
    Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
        Dim i As Evdavik.ILocalizeString = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)
        RRProfil.Text = i("VC.RisikoRenditeProfil")
        Me.Label21.Text = i("VC.YAchse")
        Me.Label18.Text = i("VC.XAchse")
        Me.Label20.Text = i("VC.Boersenwert")
    End Sub

    Protected uw As UnternehmenswertParameter
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ResourceCulture.Handle(Me)
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub SetData(ByVal uw As UnternehmenswertParameter, ByVal currency As Evdavik.Formatting.INumberConvertible(Of Double))
        Me.uw = uw
        Me.Boersenwert.NumberFormat = currency
        Me.cur63.Text = currency.unit()
        Me.Boersenwert.SetDoubleValue(uw.Boersenwert)
        ' Each combo-box index is cast straight to the enum value, so the list items must stay in
        ' the same order as RRXType and RRYType.
        Me.XAchse.SelectedIndex = CType(Me.uw.xtype, Integer)
        Me.YAchse.SelectedIndex = CType(Me.uw.ytype, Integer)
    End Sub

    Private Sub Boersenwert_ValueValidated(ByVal newvalue As Double) Handles Boersenwert.ValueValidated
        ' The value is written back only once the input has been validated.
        Me.uw.Boersenwert = newvalue
    End Sub

    Private Sub XAchse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles XAchse.SelectedIndexChanged
        Me.uw.xtype = CType(Me.XAchse.SelectedIndex, RRXType)
    End Sub
    Private Sub YAchse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles YAchse.SelectedIndexChanged
        Me.uw.ytype = CType(Me.YAchse.SelectedIndex, RRYType)
    End Sub
End Class
