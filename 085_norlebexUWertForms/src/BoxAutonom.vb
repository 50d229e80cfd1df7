' Shows and edits the autonomous-financing part of a UnternehmenswertParameter. SetData(uw) keeps
' uw.autonom as m_data and fills the three percent fields and the checkbox; each later edit writes
' back into m_data and raises EKKChanged so listeners can recompute. SetData(uw) must run before
' any edit, since the handlers write through m_data.
Imports Evdavik.BaseCtrl

Public Class BoxAutonom
    Inherits System.Windows.Forms.UserControl
    Implements IEKKBox
    Implements Evdavik.ICultureChanged


    Protected m_data As EKKRData
    Public Event EKKChanged() Implements IEKKBox.EKKChanged

    Public Sub New()
        InitializeComponent()
        Evdavik.Basics.ResourceCulture.Handle(Me)
    End Sub

    Public Sub SetData()
    End Sub
    ''' <summary>
    ''' Field values arrive in percent and are stored as fractions: entering 25 stores 0.25.
    ''' </summary>
    Private Sub AVG_TextChanged(ByVal newvalue As Double) Handles EKKReference.ValueChanged
        Me.m_data.EKKReference = newvalue / 100
        RaiseEvent EKKChanged()
    End Sub
    Private Sub ZVG_TextChanged(ByVal newvalue As Double) Handles ZEQ.ValueChanged
        Me.m_data.ZEQ = newvalue / 100
        RaiseEvent EKKChanged()
    End Sub
    Private Sub EKKA_TextChanged(ByVal newvalue As Double) Handles EKQReference.ValueChanged
        Me.m_data.EKQReference = newvalue / 100
        RaiseEvent EKKChanged()
    End Sub

    Public Sub SetData(ByVal uw As UnternehmenswertParameter) Implements IEKKBox.SetData
        Me.m_data = uw.autonom

        Me.EKKReference.SetPercentValue(Me.m_data.EKKReference)
        Me.ZEQ.SetPercentValue(Me.m_data.ZEQ)
        Me.EKQReference.SetPercentValue(Me.m_data.EKQReference)

        ' In WinForms, assigning Checked raises CheckedChanged when the value differs, so loading
        ' can already raise EKKChanged.
        Me.CheckBox1.Checked = Me.m_data.ZEQAnpassen
    End Sub
    ''' <summary>
    ''' Stores the flag and, like the percent fields, raises EKKChanged.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Me.m_data.ZEQAnpassen = Me.CheckBox1.Checked
        RaiseEvent EKKChanged()
    End Sub

    Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
        ' Each culture change looks up every label text by resource key through the central
        ' translator.
        Dim lr As Evdavik.ILocalizeString = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)

        Me.Label54.Text = lr("VC.AutonomeFinanzierung(Modigliani/Miller APV-Variante)")
        Me.Label45.Text = lr("VC.EigenkapitalquoteReferenzunternehmen")
        Me.Label46.Text = lr("VC.Zieleigenkapitalquote")
        Me.Label26.Text = lr("VC.EigenkapitalkostenReferenzunternehmen")
        Me.CheckBox1.Text = lr("VC.ZeitverlaufAnpassen")
    End Sub
End Class
