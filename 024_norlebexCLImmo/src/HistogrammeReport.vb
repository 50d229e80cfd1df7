' Builds a report charting how the answers of the checklist stored under "NORLEBEX.CLIMMO" are
' spread over a seven-step scale. The constructor adds one chart element. SetData then reads the
' document data, collects every answer value and hands a histogram of them to that chart. The
' chart subclass sets its axes and labels once, at construction.
Imports Evdavik
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.BaseData
Imports Evdavik.Render
Imports Evdavik.Elements.Chart
Imports Evdavik.Aggr

''' <summary>
''' Bericht für Histogramme zur Verteilung der Antworten
''' </summary>
<ReportAttribute("CLImmoHistogramm", "CLImmo-Histogramm")>
Public Class HistogrammeReport
	Inherits Evdavik.Render.Paragraph
	Public Sub New()
		MyBase.New()
		Add(New RenderVerteilung)
	End Sub

	''' <summary> Die Daten für den Bericht generieren </summary>
	Public Overrides Sub SetData(ByVal ri As Evdavik.Render.Paragraph)
		Dim cur = New FastWrap(Of ChecklisteUnterlagenRating)(CType(Document, IDoc), "NORLEBEX.CLIMMO").Content
		Central.Instance.Get(Of ILocalizeString)(Sole.Translator)

		' The cast relies on the constructor having added the chart as the first statement;
		' putting anything before it would break this.
		Dim rm As RenderVerteilung = CType(ri.Statements()(0), RenderVerteilung)
		rm.title = "Immobilien-Risikosymptome - Gesamtsicht"

		Dim listRisks = New List(Of Double)

		' Every answer value goes into one flat list, with no filtering.
		For Each risk As Antwort In cur.answers
			listRisks.Add(risk.answer)
		Next

		rm.SetData(New Evdavik.Sim.Result(New Evdavik.Sim.ResultName("hh", 0, 0)) With {.Histogram = New Evdavik.DropZone.histogram(listRisks.ToArray, True, True)}, Nothing, Nothing)
	End Sub

End Class

Public Class RenderVerteilung
	Inherits Evdavik.Aggr.Charts.RenderVerteilung

	Sub New()
		MyBase.New()
		chart.XAxis = New XAxisDefBlockLabels
		chart.YAxis.Titel.Text = Central.Instance.Get(Of ILocalizeString)(Sole.Translator)("VerteilungYAchse")
		chart.YAxis.ShowGrid = True
		chart.YAxis.numberformat = teldarel.common.currency.percentnodigit
		chart.XAxis.Titel.Text = ""
		' The scale runs from 1 to 7 in steps of one, so each tick below falls on a whole answer
		' value, from most risky at 1 to most promising at 7.
		chart.SetXScale(1, 7, 1)

		chart.XAxis.ticklabels.Clear()
		chart.XAxis.ticklabels.Add(1, "extrem riskant")
		chart.XAxis.ticklabels.Add(2, "riskant")
		chart.XAxis.ticklabels.Add(3, "weniger riskant")
		chart.XAxis.ticklabels.Add(4, "neutral")
		chart.XAxis.ticklabels.Add(5, "weniger vielversprechend")
		chart.XAxis.ticklabels.Add(6, "vielversprechend")
		chart.XAxis.ticklabels.Add(7, "extrem vielversprechend")
		' Width is left unbounded while height is capped at 250.
		MaxSize = New Point(Integer.MaxValue, 250)

		InnerPadding.Left = 5
		InnerPadding.Top = 5
		InnerPadding.Right = 5
		InnerPadding.Bottom = 5
	End Sub
End Class
