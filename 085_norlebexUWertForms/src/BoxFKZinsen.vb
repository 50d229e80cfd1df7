''' <summary>
''' Interest-variant editor for the debt rate that holds only the FKKAnpassen checkbox: SetData
''' binds the UnternehmenswertParameter and copies the flag in, and CheckedChanged writes it back,
''' so SetData must come before any click.
''' </summary>
Public Class BoxFKZinsen
    Implements IEKKBox, Evdavik.ICultureChanged

    Private m_uw As UnternehmenswertParameter


    Public Event EKKChanged() Implements IEKKBox.EKKChanged

    Public Sub SetData(ByVal uw As UnternehmenswertParameter) Implements IEKKBox.SetData
        m_uw = uw

        ' This raises CheckedChanged, which stores the same value into the m_uw just assigned.
        CheckBox1.Checked = uw.FKKAnpassen

    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        m_uw.FKKAnpassen = CheckBox1.Checked
    End Sub



    Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
        With Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)

            Me.CheckBox1.Text = .item("VC.ZeitverlaufAnpassen")
        End With
    End Sub


    Public Sub New()
        Me.InitializeComponent()
        Evdavik.Basics.ResourceCulture.Handle(Me)
    End Sub
End Class
