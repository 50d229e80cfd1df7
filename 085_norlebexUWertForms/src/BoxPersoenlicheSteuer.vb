' A user control that shows one PersoenlicheSteuer in its input boxes and writes each validated
' edit straight back into that same object. SetData binds the object and fills the boxes. Each
' handler then copies one box into the object, so SetData must run before the user edits anything.
Imports System.ComponentModel

Imports Evdavik
Imports Evdavik.Basics
Imports Evdavik.Services

Public Class BoxPersoenlicheSteuer
    Implements ICultureChanged

    ''' <summary>
    ''' The object being edited in place; it is null until SetData runs.
    ''' </summary>
    Private m_ps As PersoenlicheSteuer

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ResourceCulture.Handle(Me)

        Me.BoxVerkaufsart.Items.Add(Verkaufstyp.VollVerkauf)
        Me.BoxVerkaufsart.Items.Add(Verkaufstyp.HalberVerkauf)
        Me.BoxVerkaufsart.Items.Add(Verkaufstyp.isStockDividend)

    End Sub

    Public Sub SetData(ByVal ps As PersoenlicheSteuer)
        ' This is assigned first because setting SelectedItem below raises SelectedIndexChanged,
        ' whose handler reads and writes m_ps.
        m_ps = ps
        BoxVerkaufsSteuer.SetDoubleValue(ps.VerkaufsSteuer)
        BoxPslSteuer.SetDoubleValue(ps.PslSteuer)
        BoxUntAnteil.SetDoubleValue(ps.UnternehmensAnteil)
        Me.BoxVerkaufsart.SelectedItem = ps.Verkaufsart
        BoxEnabled.Checked = ps.Enabled
    End Sub

    Private Sub Verkaufssteuer_ValueValidated(ByVal newvalue As Double) Handles BoxVerkaufsSteuer.ValueValidated
        m_ps.VerkaufsSteuer = newvalue
    End Sub

    Private Sub Unternehmensanteil_ValueValidated(ByVal newvalue As Double) Handles BoxUntAnteil.ValueValidated
        m_ps.UnternehmensAnteil = newvalue
    End Sub

    Private Sub PslSteuer_ValueValidated(ByVal newvalue As Double) Handles BoxPslSteuer.ValueValidated
        m_ps.PslSteuer = newvalue
    End Sub

    Private Sub Enabled_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BoxEnabled.CheckedChanged
        m_ps.Enabled = BoxEnabled.Checked
    End Sub

    Private Sub Verkaufsart_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BoxVerkaufsart.SelectedIndexChanged
        m_ps.Verkaufsart = CType(BoxVerkaufsart.SelectedItem, Verkaufstyp)
        ' For example, HalberVerkauf shows the sales tax label and box, while VollVerkauf hides
        ' both.
        Me.LblVerkaufsSteuer.Visible = m_ps.Verkaufsart <> Verkaufstyp.VollVerkauf
        BoxVerkaufsSteuer.Visible = m_ps.Verkaufsart <> Verkaufstyp.VollVerkauf
    End Sub

    Public Sub OnCultureChanged() Implements ICultureChanged.OnCultureChanged
        _CentralServices.Translator(Central.Instance)
    End Sub


End Class
