' A user control for editing the value-oriented financing settings of a company-value parameter
' set, with three percentage inputs and one checkbox. SetData attaches it to uw.wertorientiert and
' fills the inputs from it. After that, each edit writes into that object and raises EKKChanged so
' listeners can react. OnCultureChanged relabels the controls from translation keys.
Option Strict On


Imports Evdavik
Imports norlebex.UWert


Public Class BoxWertorientiert
    Inherits System.Windows.Forms.UserControl
    Implements IEKKBox
    Implements Evdavik.ICultureChanged

    ''' <summary>
    ''' Set by SetData, and every change handler below writes into it.
    ''' </summary>
    Protected m_data As EKKRData

    Private Sub AVG_TextChanged(newvalue As Double) Handles EKKReference.ValueChanged
        ' The box shows percent, but the data holds a fraction: entering 25 stores 0.25.
        m_data.EKKReference = newvalue / 100

        RaiseEvent EKKChanged()
    End Sub

    ''' <summary>
    ''' Uses the same percent-to-fraction scaling, so 8 becomes 0.08.
    ''' </summary>
    Private Sub ZVG_TextChanged(newvalue As Double) Handles ZEQ.ValueChanged
        m_data.ZEQ = newvalue / 100

        RaiseEvent EKKChanged()
    End Sub

    Private Sub EKKA_TextChanged(newvalue As Double) Handles EKQReference.ValueChanged
        m_data.EKQReference = newvalue / 100

        RaiseEvent EKKChanged()
    End Sub

    Public Event EKKChanged() Implements IEKKBox.EKKChanged

    Public Sub SetData(uw As UnternehmenswertParameter) Implements IEKKBox.SetData
        ' Assign m_data before filling the boxes, so any ValueChanged raised while loading writes
        ' into the new data.
        m_data = uw.wertorientiert

        EKKReference.SetPercentValue(m_data.EKKReference)
        ZEQ.SetPercentValue(m_data.ZEQ)
        EKQReference.SetPercentValue(m_data.EKQReference)
        Me.CheckBox1.Checked = m_data.ZEQAnpassen
    End Sub

    ''' <summary>
    ''' The flag is stored as is, without the percent scaling the numeric boxes use.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As System.EventArgs) Handles CheckBox1.CheckedChanged
        m_data.ZEQAnpassen = Me.CheckBox1.Checked

        RaiseEvent EKKChanged()
    End Sub


    Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
        ' The text is looked up by key on each call, so a culture switch relabels the existing
        ' control without rebuilding it.
        Dim TX As Evdavik.ILocalizeString = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)

        Me.Label54.Text = TX("VC.WertorientierteFinanzierung")
        Me.Label45.Text = TX("VC.EigenkapitalquoteReferenzunternehmen")
        Me.Label46.Text = TX("VC.Zieleigenkapitalquote")
        Me.Label26.Text = TX("VC.EigenkapitalkostenReferenzunternehmen")
        Me.CheckBox1.Text = TX("VC.ZeitverlaufAnpassen")
    End Sub

    Sub New()
        InitializeComponent()
        ' Called after InitializeComponent, so the labels OnCultureChanged writes to already
        ' exist.
        Evdavik.Basics.ResourceCulture.Handle(Me)
    End Sub
End Class
