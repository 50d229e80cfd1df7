''' <summary>
''' Cost-variant editor for the debt rate: SetData binds a UnternehmenswertParameter and loads its
''' recovery rate and FKKAnpassen flag, and both change handlers write user edits back into that
''' object, so SetData must run before any edit.
''' </summary>
Public Class BoxFKKosten
    Implements IEKKBox, Evdavik.ICultureChanged

    Private m_uw As UnternehmenswertParameter


    Public Event EKKChanged() Implements IEKKBox.EKKChanged

    Public Sub SetData(ByVal uw As UnternehmenswertParameter) Implements IEKKBox.SetData
        m_uw = uw
        RecoveryRate.SetDoubleValue(m_uw.fkkosten.RecoveryRate)

        ' Setting Checked fires CheckedChanged, which writes the same value back; this works only
        ' because m_uw is assigned above.
        CheckBox1.Checked = uw.FKKAnpassen

    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        m_uw.FKKAnpassen = CheckBox1.Checked
    End Sub

    Private Overloads Sub RecoveryRate_ValueValidated(ByVal newvalue As Double) Handles RecoveryRate.ValueValidated
        RecoveryRate.GetDoubleValue(m_uw.fkkosten.RecoveryRate)
    End Sub


    Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
        With Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)
            Me.Label26.Text = .item("VC.RecoveryRate")
            Me.CheckBox1.Text = .item("VC.ZeitverlaufAnpassen")
        End With
    End Sub

   
    Public Sub New()
        Me.InitializeComponent()
        Evdavik.Basics.ResourceCulture.Handle(Me)
    End Sub
End Class
