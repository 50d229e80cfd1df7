' Builds the adjusted plan view: a paragraph holding one annual-statement table fed with projected
' plan years under several modification versions. SetData extends the plans year by year with the
' growth model and gathers the document's period modifications into an "Erwartungswerte" version
' and an "Adjustiert" version. It then generates the data over the extended years and passes it to
' the child table. The class is itself one of the "Adjustiert" modifications: Apply revalues
' currency capital against expected exchange rates, then applies correlated growth.
' OnDocumentChanged must run before Apply, because Apply reads the sources wrapped there.
Imports Evdavik.Aggr
Imports Evdavik.Render
Imports Evdavik.Infrastructure.Attributes
Imports norlebex.Risikofaktor
Imports norlebex.uprofil
Imports Evdavik.Documents
Imports System.Drawing

<Report("Adjustierung", "Adjustierte Planung")>
Public Class ReportAdjustierung
    Inherits Paragraph
    Implements IPeriodModification

    ''' <summary>
    ''' The table is child 0, and SetData relies on that position when it casts ri(0).
    ''' </summary>
    Sub New()
        Add(New RenderIstJahresabschluss(True, True))
    End Sub

    Private fi As FastWrap(Of Faktoreninventar)
    Private planungen As FastWrap(Of teldarel.data.Jahresabschluesse)
    Private pp As FastWrap(Of teldarel.data.PlanParameter)
    ''' <summary>
    ''' Context key that stores one correlator per ModificationContext, so all years processed in
    ''' one context share it.
    ''' </summary>
    Private Shared ReadOnly KAdjustierung As New Evdavik.Key(Of ModificationContext, KorrelatedGrowth)("K-Adjustierung")

    ''' <summary>
    ''' Rewraps the factor inventory, the plan statements and the plan parameters whenever the
    ''' document changes, so Apply reads from the current document.
    ''' </summary>
    Public Overrides Sub OnDocumentChanged()
        MyBase.OnDocumentChanged()
        fi = RF.RFI.Wrap(Document)
        planungen = teldarel.data.JA.PLANJAHRESABSCHLUESSE.Wrap(Document)
        pp = teldarel.data.JA.PLANPARAMETER.Wrap(Document)
    End Sub


    ' IPeriodModification Interface
    Public Sub Apply(ByVal year As Evdavik.Properties.PropertyProvider, ByVal context As ModificationContext) Implements IPeriodModification.Apply
        ' Creates the correlator from the plan parameters on first use within a context and reuses
        ' it for every later year.
        Dim correlator As KorrelatedGrowth
        If context.Get(KAdjustierung) Is Nothing Then
            correlator = KorrelatedGrowth.Create(pp.Content)
            context.Set(KAdjustierung, correlator)
        Else
            correlator = context.Get(KAdjustierung)
        End If

        Dim growths(RFSetup.Configuration.waehrungen.Length - 1) As Double

        Dim robs As Evdavik.TimeSeries.Risikofaktor
        ' Position of this year among the plan statements, used to pick the matching expected
        ' value from each risk factor.
        Dim index As Integer = planungen.Content.IndexByDate(year)
        Dim kurs, kapital As Double
        robs = fi.Content.CurrentSzenario("konjunktur")
        Dim konjunkturfaktor = (1 + robs.Erwartungswert(index)) / (1 + year(robs.id))
        ' For each configured currency, the year's rate (scenario "<currency>Kurs") is compared
        ' with the scenario's expected rate, and capital held in that currency (field
        ' "<currency>Kapital") is revalued. A zero rate only sets that currency's growth to 0.
        For i As Integer = 0 To RFSetup.Configuration.waehrungen.Length - 1 ' Anpassung Kurserwartungswerte
            robs = fi.Content.CurrentSzenario(RFSetup.Configuration.waehrungen(i) & "Kurs")
            kurs = year(robs.id)
            If kurs <> 0 Then
                growths(i) = (robs.Erwartungswert(index) - kurs) / kurs
                If robs.Erwartungswert(index) <> 0 Then
                    kapital = year(RFSetup.Configuration.waehrungen(i) & "Kapital")
                    ' Example: capital 1000, rate 2 and expected rate 2.5 give 1000 * (0.5 - 0.4)
                    ' = 100, which is added to aoaufwendungen. With an expected rate of 1.6 the
                    ' diff is -125, and subtracting it raises aoertraege by 125. A diff of exactly
                    ' zero leaves aoertraege unchanged.
                    Dim diff = kapital * (1 / kurs - 1 / robs.Erwartungswert(index))
                    If diff > 0 Then
                        year("aoaufwendungen") += diff
                    Else
                        year("aoertraege") -= diff
                    End If
                End If
            Else
                growths(i) = 0
            End If
        Next
        ' The correlator is reset and grown only after the currency bookings, so it works on the
        ' already adjusted year.
        correlator.Reset()
        correlator.Grow(year)
    End Sub
    ''' <summary>
    ''' Reports this modification as never empty.
    ''' </summary>
    Public Function IsEmpty() As Boolean Implements IPeriodModification.IsEmpty
        Return False
    End Function


    ' Render Override mit Kreditklauseln
    Public Overrides Sub RenderDisplay(ByVal g As Graphics, ByVal Size As System.Drawing.SizeF)
        ' Reads the lock entry before the base paragraph draws and the unlock entry afterwards, so
        ' the two document lookups bracket the rendering.
        Dim credit = Document("NORLEBEX.KreditLock") 'z.B. in element unternehmenserwerb
        MyBase.RenderDisplay(g, Size)
        credit = Document("NORLEBEX.KreditunLock")
    End Sub


    ' SetData
    Public Overrides Sub SetData(ri As Paragraph)
        ' Parametervorlagen für Jahresabschlüsse Planung
        Dim doc As New UWDocument(Document)
        ' Projection length is phase 1 plus the longer of Dauer and phase 1, with a minimum of 5.
        ' Phase 1 of 3 and Dauer 10 give 13; phase 1 of 2 and Dauer 1 give 4, which is raised to
        ' 5.
        Dim pfad As Integer = Math.Max(doc.Wachstum.LaengePhase1 + Math.Max(doc.UWParameter.Dauer, doc.Wachstum.LaengePhase1), 5)
        ' Anzahl Jahre total: Laenge Planungen+Phase1+Phase2
        Dim jahre As Integer = doc.Planungen.Length + pfad

        Dim manager As teldarel.data.JASuccessorManager = Nothing
        ' Sequence over the existing plans; its last year seeds the projection.
        Dim P As New teldarel.data.JASequenceAlternativeManager(Nothing, doc.Planungen, 0, Nothing)

        Dim w = doc.Wachstum
        Dim upara = doc.UWParameter
        Dim ctx As New ModificationContext
        ' Each iteration derives a successor from the previous year and applies one AdvanceYear
        ' step, so year i builds on year i - 1. The last successor's manager is kept for
        ' ExtendedSequence below.
        If w IsNot Nothing Then
            Dim jn = P.Sequence.Last
            Dim gen As New WachstumsGenerator(w, jn)
            manager = Nothing
            For i As Integer = 0 To pfad - 1
                ' Phase 1 tax, distribution and depreciation rates apply while i <
                ' LaengePhase1, as its investment quota and the run's (UWertFrame). With a phase 1 of 3 years, i = 0, 1 and 2 use them.
                Dim pf1 As Boolean = i < w.LaengePhase1
                Dim steuersatz As Double = If(pf1, upara.Steuersatz1, upara.Steuersatz2)
                Dim ausschuettung As Double = If(pf1, w.Ausschuettungsquote1, w.Ausschuettungsquote2)
                Dim abschreibung As Double = If(pf1, w.Abschreibungsquote1, w.Abschreibungsquote2)
                ' The generator must advance before AdvanceYear reads its revenue and cost growth
                ' rates for this period.
                gen.NextYear(i)
                jn = New teldarel.data.JASuccessorManager(Nothing, jn, Nothing, 0).Successor
                ' Growth rates enter as factors, so 3 % revenue growth becomes 1.03; the tax rate
                ' is the phase rate multiplied by steuersatz0.
                Dim fade As New AdvanceYear(1 + gen.UmsatzWachstumsrate, 1 + gen.KostenWachstumsrate, ausschuettung, upara.fremdkapitalzins, steuersatz * upara.steuersatz0, abschreibung,
                    IIf(i < doc.Wachstum.LaengePhase1, doc.Wachstum.Investitionsquote1, doc.Wachstum.Abschreibungsquote2), i >= doc.Wachstum.LaengePhase1, w.Investitionszeitpunkt1)
                fade.Apply(jn, ctx)
                manager = jn.JAManager
            Next
        End If

        ' ----------------------------------------- ' 
        ' Modifikationen sammeln
        ' Without the versions below the table shows the original plan (its base version) over the extended years.
        Dim gens As New ReportJahresabschlussKonfiguration()

        ' alle anderen Schichten erzeugen
        Dim zinssatz As IPeriodModification = Document(norlebex.Massnahmen.MN.MASSNAHMENZINSSATZ.Name)
        Dim placement As IPeriodModification = Document(norlebex.Massnahmen.MN.MASSNAHMENMODIFIKATION.Name)
        Dim fremdgeld As IPeriodModification = Document(norlebex.Massnahmen.MN.MASSNAHMENRESTKOSTEN.Name)
        Dim normalizer As IPeriodModification = Document(norlebex.Massnahmen.MN.MASSNAHMENNORMALIZER.Name)
        Dim mndreieck As IPeriodModification = Document("VC.DREIECK.ERWARTUNGSWERT")
        Dim ricorr As IPeriodModification = Evdavik.Services._RIServicesExtension.AoRisikenErwartungswert(Document)
        Dim ekrendite As IPeriodModification = Document("VC.EKMODIFIKATION")

        If placement IsNot Nothing Then
            ' the expected values take the original plan's place as the base Adjustiert is compared with
            gens.ClearVersions()
            Dim si As New ModificationList("Erwartungswerte")
            If zinssatz IsNot Nothing Then si.Add(zinssatz)
            If placement IsNot Nothing Then si.Add(placement)
            If fremdgeld IsNot Nothing Then si.Add(fremdgeld, 0, 0)
            si.Add(mndreieck)
            If ricorr IsNot Nothing Then si.Add(ricorr)
            If ekrendite IsNot Nothing Then si.Add(ekrendite)
            If normalizer IsNot Nothing Then si.Add(normalizer)
            gens.AddVersion(si)
        End If

        ' Only built when the triangle modification exists. This report itself is added after the
        ' equity-return modification and before the normalizer.
        If mndreieck IsNot Nothing Then
            Dim gi As New ModificationList("Adjustiert")
            If zinssatz IsNot Nothing Then gi.Add(zinssatz)
            If placement IsNot Nothing Then gi.Add(placement)
            If fremdgeld IsNot Nothing Then gi.Add(fremdgeld, 0, 0)
            gi.Add(mndreieck)
            If ricorr IsNot Nothing Then gi.Add(ricorr)
            If ekrendite IsNot Nothing Then gi.Add(ekrendite)
            gi.Add(Me)
            If normalizer IsNot Nothing Then gi.Add(normalizer)
            If Not gi.IsEmpty Then gens.AddVersion(gi)
        End If

        ' Generates the data over the existing plans plus the projected years, using the manager
        ' set by the projection loop.
        Dim jd As JDoc = gens.GenerateJDoc(New RDoc(Document), manager.ExtendedSequence(jahre).ToArray)

        ' Hands the generated data to the table added in the constructor, reached through its
        ' RenderJahresabschluesse base.
        CType(CType(ri(0), RenderIstJahresabschluss), RenderJahresabschluesse).SetData(jd)
    End Sub
End Class
