' Provides a settings panel that edits the valuation parameters of a UWDocument: the phase-two
' growth rate, the tax rate, the equity cost, the duration, the pension cost flag and the debt
' interest type. SetDocument copies the document's values into the controls, and each control's
' event handler writes edits straight back into the document held in m_uw. SetDocument must
' therefore run before the user edits anything. On load, OnCultureChanged fills the captions from
' the central translator.
Imports norlebex.UWert
Imports Evdavik.Controls
Imports Evdavik.Central
Imports Evdavik.Render

Public Class FormUWParameterSani
    Inherits Evdavik.BaseCtrl.BaseControl
    Implements Evdavik.ICultureChanged


    Protected m_uw As UWDocument

    ''' <summary>
    ''' Assigns m_uw first, so that CheckedChanged handlers fired while the boxes are set below
    ''' already have a document to write to.
    ''' </summary>
    Public Sub SetDocument(ByVal uw As UWDocument)
        m_uw = uw
        wachstumsrate2.SetPercentValue(uw.Wachstum.WachstumsrateUmsatz2)
        UsePensionskosten.Checked = m_uw.UWParameter.usepensionskosten
        EKK.SetPercentValue(uw.UWParameter.eigenkapitalkosten)
        Steuersatz.SetPercentValue(uw.UWParameter.Steuersatz)
        Dauer.SetIntValue(m_uw.UWParameter.Dauer)
        ' Each call forces the equity interest type to Eigenkapitalkosten, so loading the panel
        ' changes the document.
        uw.UWParameter.eigenkapitalzinstyp = EKZinsTyp.Eigenkapitalkosten
        ' A document with no debt interest type defaults to Fremdkapitalkosten. This ensures one
        ' of the two boxes below is checked.
        If uw.UWParameter.fremdkapitalzinstyp = FKZinsTyp.None Then
            uw.UWParameter.fremdkapitalzinstyp = FKZinsTyp.Fremdkapitalkosten
        End If
        ' Each box is checked only when its type matches. For example, Fremdkapitalzins checks the
        ' second box and clears the first.
        Fremdkapitalkosten.Checked = uw.UWParameter.fremdkapitalzinstyp = FKZinsTyp.Fremdkapitalkosten
        Fremdkapitalzins.Checked = uw.UWParameter.fremdkapitalzinstyp = FKZinsTyp.Fremdkapitalzins
    End Sub


    ' The percent boxes show percent (3 for 3 %); the document holds fractions.
    Private Sub wachstumsrate2_ValueValidated(newvalue As Double) Handles wachstumsrate2.ValueValidated
        ' For example, an entry of 3 is stored as 0.03.
        m_uw.Wachstum.WachstumsrateUmsatz2 = newvalue / 100
    End Sub


    Private Sub Steuersatz_ValueValidated(newvalue As Double) Handles Steuersatz.ValueValidated
        m_uw.UWParameter.Steuersatz = newvalue / 100
    End Sub



    Private Sub EKKA_ValueValidated(newvalue As Double) Handles EKK.ValueValidated
        m_uw.UWParameter.eigenkapitalkosten = newvalue / 100
    End Sub


    Private Sub Dauer_Validated(sender As Object, e As EventArgs) Handles Dauer.Validated
        Dauer.GetIntValue(m_uw.UWParameter.Dauer)
    End Sub


    Private Sub Fremdkapitalzins_CheckedChanged(sender As Object, e As EventArgs) Handles Fremdkapitalzins.CheckedChanged
        ' Only the box being checked writes the type. Unchecking a box changes nothing, so the
        ' type switches only when the other box is checked.
        If Fremdkapitalzins.Checked Then
            m_uw.UWParameter.fremdkapitalzinstyp = FKZinsTyp.Fremdkapitalzins
        End If
    End Sub

    Private Sub Fremdkapitalkosten_CheckedChanged(sender As Object, e As EventArgs) Handles Fremdkapitalkosten.CheckedChanged
        If Fremdkapitalkosten.Checked Then
            m_uw.UWParameter.fremdkapitalzinstyp = FKZinsTyp.Fremdkapitalkosten
        End If
    End Sub


    Private Sub UsePensionskosten_CheckedChanged(sender As Object, e As EventArgs) Handles UsePensionskosten.CheckedChanged
        m_uw.UWParameter.usepensionskosten = UsePensionskosten.Checked
    End Sub

    Private Sub FormUWParameterSani_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Skips translation in the designer. At run time the captions are translated once when the
        ' panel loads.
        If DesignMode Then Exit Sub
        OnCultureChanged()
    End Sub

    Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged

        Dim translator As Evdavik.ILocalizeString = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)
        Simulation.Text = translator.Item("VC.Unternehmensbewertung")
        Label9.Text = translator.Item("VC.Jahre")
        Label3.Text = translator.Item("VC.FürWACCBerechnung")

        Dauer.Name = translator.Item("VC.Dauer")
        Label2.Text = translator.Item("VC.JährlWachstumsratePhaseZwei")
        Label26.Text = translator.Item("VC.Eigenkapitalkosten")
        Fremdkapitalkosten.Text = translator.Item("VC.Fremdkapitalkosten")
        UsePensionskosten.Text = translator.Item("VC.PensionsrückstellungskostensatzBerücksichtigen")
        Label16.Text = translator.Item("VC.PlanungsdauerFürEigenkapitalbedarf")
        Fremdkapitalzins.Text = translator.Item("VC.Fremdkapitalzins")
        Label42.Text = translator.Item("VC.Steuersatz")
    End Sub
    ''' <summary>
    ''' InitializeComponent creates the controls before ResourceCulture.Handle receives the panel.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Evdavik.Basics.ResourceCulture.Handle(Me)
    End Sub
End Class
