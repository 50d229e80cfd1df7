' Extends the mix chart report with company-value charts. It adds a growth chart and a WACC chart,
' and replaces the chart for the quantile matching the configured result reference with a series
' of UWSEQ values from the same model. Each chart content builds a UWDocument over the read-only
' document in SetData, creates one data point per year and passes the points to its line renderer.
' Points are labelled with two-digit years or period names. Every model here is built from the
' report's current mix.
Imports Evdavik.Aggr
Imports Evdavik.Aggr.Charts
Imports Evdavik.Central
Imports Evdavik.Documents
Imports Evdavik.Elements.Chart
Imports Evdavik.Formatting
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Render
Imports Evdavik.Services
Imports Evdavik.Sim
Imports System.Drawing
Imports Evdavik.Nodes

<NodeAttribute("UWertGrafik", "UWert Grafiken mit Streuung")>
Public Class ReportGrafikMitStreuung
    Inherits Evdavik.Aggr.Charts.ReportGrafikMixDyn

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Adds the two model charts after the base charts; both share one model built from the
    ''' document and the mix.
    ''' </summary>
    Protected Overrides Sub AddExtras()
        MyBase.AddExtras()
        Dim uw As New UWDocument(m_document)
        Dim model As New Unternehmenswertmodell(uw, m_mix, New Lengths(uw, -1))
        AddChart(New WachstumChartContent(model, m_mix))
        AddChart(New WACCChartContent(model, m_mix))

    End Sub

    ''' <summary>
    ''' Intercepts only the quantile whose name equals UWParameter.ergebnisbezug, compared
    ''' case-insensitively. QGraphic selects the range chart, otherwise the mix chart is used; every
    ''' other quantile goes to the base.
    ''' </summary>
    Protected Overrides Sub AddChart(q As QuantilDefinition)
        Dim doc As New UWDocument(m_document)
        If String.Equals(q.Name, doc.UWParameter.ergebnisbezug, StringComparison.CurrentCultureIgnoreCase) Then
            Dim model As New Unternehmenswertmodell(doc, m_mix, New Lengths(doc, -1))
            If q.QGraphic Then
                AddChart(New SAQChartContentLineMitStreuung(q.Name, model, m_mix))
            Else
                AddChart(New SAQMixChartContent(q.Name, model, m_mix))

            End If
        Else
            MyBase.AddChart(q)
        End If
    End Sub
End Class

' Neue Charts
Public Class RenderLineChartWachstum
    Inherits RenderLineChart
    Sub New(titel As String, y As String, numberformat As INumberFormat(Of Double))
        MyBase.New(titel, y, numberformat, True)
    End Sub

    ''' <summary>
    ''' Supplies SteppedLineChartRow rows in place of the base row type.
    ''' </summary>
    Public Overrides Function CreateRow() As ChartRow
        Return New SteppedLineChartRow
    End Function
End Class


''' <summary>
''' Growth chart of revenue growth over actual and projected years for one model.
''' </summary>
Public Class WachstumChartContent
    Inherits ChartContent
    Protected uw As Unternehmenswertmodell

    Sub New(uw As Unternehmenswertmodell, Optional alternative As Integer = 0)
        MyBase.New("WAchstum", alternative)
        Me.uw = uw
    End Sub

    Public Overrides Function CreateChart() As RenderInfo
        Return New RenderLineChartWachstum(title, yaxis, format)
    End Function

    ''' <summary>
    ''' Points come in three blocks: actual years at 0; phase 0 years, which all repeat the first
    ''' plan's revenue over its previous year minus 1; and phase 1 and 2 years from the growth
    ''' generator. For example, revenue of 110 after 100 gives 0.1. Labels keep the last two digits,
    ''' so 2019 becomes "19".
    ''' </summary>
    Public Overrides Sub SetData(cr As RenderInfo, doc As IReadonlyDoc)
        CreateFormat(doc.Culture)
        Dim udoc As New UWDocument(doc)
        ' Seeded with the first Jahresabschluss and advanced once per period below, before each
        ' rate is read.
        Dim wgen As New WachstumsGenerator(uw.w, udoc.Jahresabschluesse.First)

        Dim datapoints As New List(Of DataPoint)
        Dim r As DataPoint
        For i As Integer = 0 To udoc.Jahresabschluesse.Length - 1
            r = New DataPoint
            r.yvalue = 0
            r.label = (udoc.Jahresabschluesse(i).enddate.Year Mod 100).ToString("00")
            datapoints.Add(r)
        Next
        ' Projected labels start at the first plan's end year and count up by one per point.
        Dim year As Integer = udoc.Planungen(0).enddate.Year
        For i As Integer = 0 To uw.ms.Lengths.phase0 - 1
            r = New DataPoint
            r.yvalue = udoc.Planungen(0)("umsatz") / udoc.Planungen(0).Vorjahr("umsatz") - 1
            r.label = (year Mod 100).ToString("00")
            year += 1
            datapoints.Add(r)
        Next
        For period As Integer = 0 To uw.ms.Lengths.phase1 + uw.ms.Lengths.phase2 - 1
            wgen.NextYear(period)
            r = New DataPoint
            r.yvalue = wgen.UmsatzWachstumsrate
            r.label = (year Mod 100).ToString("00")
            year += 1
            datapoints.Add(r)
        Next

        CType(cr, RenderLineChartWachstum).SetData(datapoints.ToArray, alternative)

    End Sub

    ''' <summary>
    ''' Only prepares the number format and returns Nothing instead of a chart control.
    ''' </summary>
    Public Overrides Function CreateMSChart(doc As IReadonlyDoc) As System.Windows.Forms.DataVisualization.Charting.Chart
        CreateFormat(doc.Culture)
        Return Nothing
    End Function

    Public Overrides ReadOnly Property title As String
        Get
            Return "Wachstum"
        End Get
    End Property
    Public Overrides ReadOnly Property format As INumberFormat(Of Double)
        Get
            Return teldarel.common.currency.percentonedigit
        End Get
    End Property
End Class 'WachstumChartContent

''' <summary>
''' WACC chart over actual and projected periods for one model.
''' </summary>
Public Class WACCChartContent
    Inherits ChartContent
    Protected uw As Unternehmenswertmodell

    Sub New(uw As Unternehmenswertmodell, Optional alternative As Integer = 0)
        MyBase.New("WACC", alternative)
        Me.uw = uw
    End Sub

    Public Overrides Function CreateChart() As RenderInfo
        Return New RenderLineChart(title, yaxis, format, True)
    End Function

    ''' <summary>
    ''' Actual periods carry NaN values and are named by negative offsets; projected periods show
    ''' uw.WACC across phases 0 to 2. With 3 actual years the names come from -3, -2 and -1, then
    ''' from 0, 1 and onward.
    ''' </summary>
    Public Overrides Sub SetData(cr As RenderInfo, doc As IReadonlyDoc)
        CreateFormat(doc.Culture)
        Dim ipl = DefaultResultLabel.Create(doc).Period
        Dim udoc As New UWDocument(doc)

        Dim datapoints As New List(Of DataPoint)
        Dim r As DataPoint
        'Vergangenheit
        For i As Integer = 0 To udoc.Jahresabschluesse.Length - 1
            r = New DataPoint
            r.yvalue = Double.NaN
            r.label = ipl.NumberToName(i - udoc.Jahresabschluesse.Length, FormatGrading.schlumberger)
            datapoints.Add(r)
        Next
        For phase = 0 To uw.ms.Lengths.phase0 + uw.ms.Lengths.phase1 + uw.ms.Lengths.phase2 - 1
            r = New DataPoint
            r.yvalue = uw.WACC(phase)
            r.label = ipl.NumberToName(phase, FormatGrading.schlumberger)
            datapoints.Add(r)
        Next

        CType(cr, RenderLineChart).SetData(datapoints.ToArray, alternative)
    End Sub

    Public Overrides ReadOnly Property title As String
        Get
            Return "WACC"
        End Get
    End Property
    Public Overrides ReadOnly Property format As INumberFormat(Of Double)
        Get
            Return teldarel.common.currency.percentonedigit
        End Get
    End Property

    Public Overrides Function CreateMSChart(doc As IReadonlyDoc) As System.Windows.Forms.DataVisualization.Charting.Chart
        CreateFormat(doc.Culture)
        Return Nothing
    End Function

End Class 'WACCChartContent


#Region "Charts"

Public Class SAQMixChartContent
    Inherits MixChartContent
    Protected uw As Unternehmenswertmodell
    Public Sub New(name As String, uw As Unternehmenswertmodell, Optional alternative As Integer = 0)
        MyBase.New(name, alternative)
        Me.uw = uw
    End Sub

    ''' <summary>
    ''' The base data is set first. Then one UWSEQ value per projected period is added as series 1,
    ''' labelled with two-digit years starting at the first plan's end year.
    ''' </summary>
    Public Overrides Sub SetData(cr As RenderInfo, doc As IReadonlyDoc)
        MyBase.SetData(cr, doc)
        Dim udoc As New UWDocument(doc)

        Dim datapoints As New List(Of DataPoint)
        Dim r As DataPoint
        Dim year As Integer = udoc.Planungen(0).enddate.Year
        Dim ueq As New UWSEQ(udoc, uw.ms)
        For period As Integer = 0 To uw.ms.Lengths.phase0 + uw.ms.Lengths.phase1 + uw.ms.Lengths.phase2 - 1
            r = New DataPoint
            r.yvalue = ueq.SEquivalence(period)
            r.label = (year Mod 100).ToString("00")
            year += 1
            datapoints.Add(r)
        Next

        CType(cr, RenderLineChart).SetData(datapoints.ToArray, 1)
    End Sub
End Class 'SAQMixChartContent
Public Class SAQChartContentLineMitStreuung
    Inherits Evdavik.Aggr.Charts.RangeChartContent
    Protected uw As Unternehmenswertmodell
    Public Sub New(name As String, uw As Unternehmenswertmodell, Optional alternative As Integer = 0)
        MyBase.New(name, alternative)
        Me.uw = uw
    End Sub

    ''' <summary>
    ''' Builds the same series as SAQMixChartContent but passes it as series 3 to the range renderer
    ''' through its RenderLineChart base.
    ''' </summary>
    Public Overrides Sub SetData(cr As RenderInfo, doc As IReadonlyDoc)
        MyBase.SetData(cr, doc)
        Dim udoc As New UWDocument(doc)

        Dim datapoints As New List(Of DataPoint)
        Dim r As DataPoint
        Dim year As Integer = udoc.Planungen(0).enddate.Year
        Dim ueq As New UWSEQ(udoc, uw.ms)
        For period As Integer = 0 To uw.ms.Lengths.phase0 + uw.ms.Lengths.phase1 + uw.ms.Lengths.phase2 - 1
            r = New DataPoint
            r.yvalue = ueq.SEquivalence(period)
            r.label = (year Mod 100).ToString("00")
            year += 1
            datapoints.Add(r)
        Next

        CType(CType(cr, RenderLineChartMitStreuung), RenderLineChart).SetData(datapoints.ToArray, 3)

    End Sub

End Class 'SAQChartContentLineMitStreuung
#End Region
