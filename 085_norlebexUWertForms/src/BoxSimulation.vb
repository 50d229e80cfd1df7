''' <summary>
''' Edits the simulation inputs of a UnternehmenswertParameter object: the risk-free rate,
''' market-portfolio return and deviation, the confidence level and the valuation date (stichtag).
''' SetData copies values from uw into the controls, fills the confidence-level list from the
''' framework, and limits the date picker around the oldest annual statement. The ValueValidated,
''' SelectedIndexChanged and ValueChanged handlers then write user edits back into that same uw
''' instance. The m_setting flag is raised while SetData runs, so date changes made by code are not
''' written back. OnCultureChanged relabels the controls in the current language.
''' </summary>
Public Class BoxSimulation
    Implements Evdavik.ICultureChanged

    Private m_setting As Boolean = False
    Protected uw As UnternehmenswertParameter
    Protected w As Evdavik.Aggr.WachstumsParameter

    Sub New()
        ' Dieser Aufruf ist zur Designerunterstützung erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Evdavik.Basics.ResourceCulture.Handle(Me)
    End Sub

    ''' <summary>
    ''' Populate the simulation controls
    ''' </summary>
    ''' <param name="uw">the unternehmenswertparameter</param>
    Public Sub SetData(uw As UnternehmenswertParameter, aeltesterJahresAbschluss As teldarel.data.Jahresabschluss)


        ' Raised so DateTimePicker1_ValueChanged ignores the values set below; the Finally block
        ' clears it even if loading throws.
        Me.m_setting = True
        Try
            Me.uw = uw
            ' uw holds rates as fractions, while the handlers below divide the entered value by
            ' 100, so an entry of 2.5 is stored as 0.025.
            Me.RLZ.SetPercentValue(uw.rlz)
            Me.RMarktportfolio.SetPercentValue(uw.RenditeMarktportfolio)
            Me.DevMR.SetPercentValue(uw.DevMR)


            Dim niveausMsg = Evdavik.Services._Framework.NiveausRequested(Evdavik.Central.Instance)

            ' stelle die Konfidenzniveaus zur Wahl
            Dim niveaus As New List(Of Object)

            ' Stays -1 when uw.Niveau matches no offered level, so the list then shows no
            ' selection.
            Dim index As Integer = -1
            For Each n In niveausMsg.Niveaus
                If n = uw.Niveau Then index = niveaus.Count
                niveaus.Add(New RatingItem(n))
            Next
            Me.Niveau.Items.Clear()
            Me.Niveau.Items.AddRange(niveaus.ToArray())
            ' A matching selection raises Niveau_SelectedIndexChanged, which fills PoD and writes
            ' the same level back into uw.
            Me.Niveau.SelectedIndex = index

            ' Setzen der Datumswerte
            If aeltesterJahresAbschluss IsNot Nothing Then
                ' The allowed range runs from 1 January of the year before the oldest statement to
                ' 31 December of its own year. For example, a startdate in March 2015 allows
                ' 2014-01-01 to 2015-12-31. MaxDate is opened first, as a later statement's MinDate
                ' may lie beyond the previous MaxDate.
                Me.DateTimePicker1.MaxDate = DateTimePicker.MaximumDateTime
                Me.DateTimePicker1.MinDate = New Date(aeltesterJahresAbschluss.startdate.Year - 1, 1, 1)
                Me.DateTimePicker1.MaxDate = New Date(aeltesterJahresAbschluss.startdate.Year, 12, 31)
            End If

            ' assure that stichtag is set within rangelimits
            If uw.stichtag < DateTimePicker1.MinDate Then
                ' A date before the range is logged as a warning and moved to 31 December of the
                ' year before the oldest statement, e.g. startdate 2015 gives 2014-12-31.
                Evdavik.Services._CentralServices.Console(Evdavik.Central.Instance).Prompt(String.Format(Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)("VC.StichtagZuKlein"), uw.stichtag), Evdavik.ConsoleCategory.Warning)
                uw.stichtag = New Date(aeltesterJahresAbschluss.startdate.Year - 1, 12, 31)
            ElseIf uw.stichtag > DateTimePicker1.MaxDate Then
                ' A date after the range is logged, moved to 31 December of the statement's own
                ' year and also shown in a message box.
                Evdavik.Services._CentralServices.Console(Evdavik.Central.Instance).Prompt(String.Format(Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)("VC.StichtagZuGroß"), uw.stichtag), Evdavik.ConsoleCategory.Warning)
                uw.stichtag = New Date(aeltesterJahresAbschluss.startdate.Year, 12, 31)
                MessageBox.Show(Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)("VC.StichtagZuGroß"), Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)("VC.StichtagUnpassendCaption"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' uw.stichtag is already corrected here, and m_setting stops the picker's event from
            ' writing it back.
            Me.DateTimePicker1.Value = uw.stichtag


        Finally
            Me.m_setting = False
        End Try
    End Sub

    Private Sub Nachfragewachstumsrate_ValueValidated(newvalue As Double)
        uw.Nachfragewachstumsrate = newvalue
    End Sub

    Private Sub Steuersatz_ValueValidated(newvalue As Double)
    End Sub

    Private Sub RLZ_ValueValidated(newvalue As Double) Handles RLZ.ValueValidated
        uw.rlz = newvalue / 100.0
    End Sub

    Private Sub RMarktportfolio_ValueValidated(newvalue As Double) Handles RMarktportfolio.ValueValidated
        uw.RenditeMarktportfolio = newvalue / 100.0
    End Sub

    Private Sub Niveau_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles Niveau.SelectedIndexChanged
        Dim item As RatingItem = Me.Niveau.SelectedItem
        If item IsNot Nothing Then
            ' calculate PoD for this item
            Dim scale As teldarel.data.RatingScale = teldarel.MJPlanung.FinanzratingFunction.rconstants.Scale(Evdavik.Aggr.SimOptions.RisikoOptions().scalename)
            ' The scale classifies the complement of the level, so a level of 0.99 is classified
            ' as 0.01; if Classify returns Nothing, the ?. operator leaves PoD empty.
            Me.PoD.Text = scale.Classify(1.0 - item.item)?.rating
            uw.Niveau = item.item
        End If
    End Sub
    Private Sub DevMR_ValueValidated(newvalue As Double) Handles DevMR.ValueValidated
        uw.DevMR = newvalue / 100.0
    End Sub

    Public Sub OnCultureChanged() Implements Evdavik.ICultureChanged.OnCultureChanged
        Dim cls As Evdavik.ILocalizeString = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)
        Me.Simulation.Text = cls("VC.Simulation")
        Me.Label8.Text = cls("VC.KonfidenzNiveau")
        Me.Label19.Text = cls("VC.RenditeMarktportfolio(Eigenkapital)")
        Me.Label10.Text = cls("VC.RisikoloserZinssatz")
        Me.Label9.Text = cls("VC.StandardabweichungMarktportfolio")
    End Sub

    Private Sub DateTimePicker1_ValueChanged(sender As Object, e As EventArgs) Handles DateTimePicker1.ValueChanged
        ' Skips changes made by SetData, so only user edits reach uw.stichtag.
        If Me.m_setting Then Return

        uw.stichtag = Me.DateTimePicker1.Value
    End Sub
End Class
