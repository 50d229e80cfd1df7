' Displays and edits the demand growth rate held in a company value parameter object, with a
' percent format set in the constructor. SetData stores the object and shows its rate, a validated
' edit writes the new value back into that stored object, and OnCultureChanged retranslates the
' caption.
Imports Evdavik.BaseCtrl
Imports Evdavik
Imports Evdavik.Basics

Public Class BoxDarstellung
    Implements ICultureChanged

    Protected uw As UnternehmenswertParameter

    ''' <summary>
    ''' creator, c.f. InitializeComponent
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        InitializeComponent()
        ResourceCulture.Handle(CType(Me, ICultureChanged))

        Me.Nachfragewachstumsrate.NumberFormat = teldarel.common.currency.percentoneoptionaldigit

    End Sub

    ''' <summary>
    ''' sets data
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal uw As UnternehmenswertParameter)

        Me.uw = uw

        '--- Darstellung:
        Me.Nachfragewachstumsrate.SetDoubleValue(uw.Nachfragewachstumsrate)

    End Sub

    '---------------------
    '-----DARSTELLUNG-----
    '---------------------
    Private Sub Nachfragewachstumsrate_ValueValidated(ByVal newvalue As System.Double) Handles Nachfragewachstumsrate.ValueValidated
        ' SetData must have run first; otherwise uw is Nothing and this line throws.
        Me.uw.Nachfragewachstumsrate = newvalue
    End Sub

    ''' <summary>
    ''' Processes culture change evente -> translate
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub OnCultureChanged() Implements ICultureChanged.OnCultureChanged

        Dim t = Services._CentralServices.Translator(Central.Instance)

        Me.Label28.Text = t("VC.DurchschnittlicheNachfrageWachstumsrate")

    End Sub

End Class
