' Builds the report tables for company valuations. RenderUnternehmenswert writes one table:
' valuation parameters and growth phases, then one block per valuation method with the rows of
' several valuations side by side, then the risk and result positions. UwertMixErgebnisse writes a
' multi-year table in which each row method adds one row per selected alternative and one cell per
' simulated year. It draws a separator line under the last row of each block. SetDocument must run
' before CreateContent, because every row method reads the UWDocument wrapper that SetDocument
' creates.
Imports norlebex.UWert
Imports norlebex.uprofil
Imports Evdavik
Imports Evdavik.Services
Imports Evdavik.Aggr
Imports Evdavik.Properties
Imports System.Drawing
Imports Evdavik.Elements.Table
Imports Evdavik.Formatting
Imports Evdavik.Render
Imports Evdavik.Basics
Imports Evdavik.Infrastructure.Attributes

''' <summary>
''' Unternehmenswert nach 3-stufen-Modell
''' </summary>
Partial Public Class RenderUnternehmenswert
	Inherits RenderKennzahlen

	''' <summary>
	''' Die Unternehmenswertmodelle, die ausgegeben werden sollen
	''' </summary>
	Protected Sub AddUW(ByVal uw As IEnumerable(Of UnternehmenswertMethode))
		' One slot per valuation. The array is reused and overwritten for every row before
		' AddRowUW receives it.
		Dim formula(uw.Count - 1) As Double
		Dim idx As Integer = 0
		' idx follows the position of line in the first valuation's DetailLines, so the other
		' valuations are read at the same index.
		For Each line As UWLine In uw(0).DetailLines
			formula(0) = line.value
			If uw.Count > 0 Then
				For i As Integer = 1 To uw.Count - 1
					' A shorter valuation has no entry at this position, so it gets NaN instead of
					' an index error.
					If uw(i).DetailLines.ToArray.Length > idx Then
						formula(i) = uw(i).DetailLines.ToArray(idx).value
					Else
						formula(i) = Double.NaN
					End If
				Next
			End If

			AddRowUW(line, formula)

			idx += 1
		Next
	End Sub

	Protected Overrides Sub CreateContent(ByVal printing As Boolean)
		' Picks exactly one case. A null uw and an empty uw each write a single header message and
		' stop. When j is Nothing, nothing is written.
		Dim culture As ILocalizeString = _CentralServices.Translator(Evdavik.Central.Instance)
		If uw Is Nothing Then
			table.AddRow().AddCell(culture("VC.LaengePhase1Ist0"), False).CopyProperties(TableStyles.Header)
			Return
		ElseIf uw.Length = 0 Then
			table.AddRow().AddCell(culture("VC.NeuSimulieren"), False).CopyProperties(TableStyles.Header)
			Return
		ElseIf Not j Is Nothing Then

			AddTitleRow(table, culture("VC.3StufigesUnternehmenswertmodell(vor persönlichen Steuern)"), TableStyles.Header)
			Dim bold As New TableCell
			bold.bold = True
			' The bold cell is passed as the style for the valuation date row only. The other
			' AddRowUwStr calls pass Nothing, and "n.def." is the text shown when the key gives no
			' value.
			AddRowUwStr(table, culture("VC.Betrachtungszeitpunkt"), "stichtag", bold, "n.def.")
			' The cost of equity comes from the parameters together with the "eigenkapitalquote"
			' of the first plan in Planungen.
			AddRow(table, numberstyle._1, culture("VC.Eigenkapitalkosten"), doc.UWParameter.EKKZ(doc.doc, New EKKParamPerYear(doc.Planungen(0)("eigenkapitalquote"))), Nothing)
			AddRow(table, numberstyle._1, culture("VC.Fremdkapitalkosten"), doc.UWParameter.fremdkapitalzins, Nothing)
			' Only the first year's WACC of the first valuation is shown, with its type text added
			' to the label.
			AddRow(table, numberstyle._1, culture("VC.WACC") & uw(0).WACCTypeText, uw(0).WACC(0), Nothing)
			AddEmptyRow(table)
			AddRowUwStr(table, culture("VC.Phase0(Planung)"), "SpannePhase0", Nothing, "n.def.")
			AddRowUwStr(table, culture("VC.Phase1"), "SpannePhase1", Nothing, "n.def.")
			AddRow(table, numberstyle._1, "  " & culture("VC.Wachstumsrate"), doc.Wachstum.WachstumsrateUmsatz1, Nothing)
			AddRow(table, numberstyle._2, "  " & culture("VC.DauerInJahren"), doc.Wachstum.LaengePhase1, Nothing)
			AddRowUwStr(table, culture("VC.Phase2"), "SpannePhase2", Nothing, "n.def.")
			AddRow(table, numberstyle._1, "  " & culture("VC.Wachstumsrate"), doc.Wachstum.WachstumsrateUmsatz2, Nothing)
			AddEmptyRow(table)
			table.AddRow()
			' Each valuation's ms feeds a risk-surcharge model, so this block always appears. The
			' optional blocks below build their models from ms.Alternative, except the SAQ block,
			' which uses ms.
			AddUW(uw.Select(Function(x) UWRisikozuschlag.Create(doc, x.ms)))
			AddEmptyRow(table)
			' Each optional block is controlled by its own UnternehmenswertParameter switch. Every
			' block is followed by an empty row.
			If UnternehmenswertParameter.UseMultiplikator Then
				AddUW(uw.Select(Function(x) New UWMultiplikatorStatisch(doc, x.ms.Alternative)))
				AddEmptyRow(table)
			End If
			If UnternehmenswertParameter.UseEndwert Then
				AddUW(uw.Select(Function(x) New UWEndwert(doc, x.ms.Alternative)))
				AddEmptyRow(table)
			End If
			If UnternehmenswertParameter.UseRisikoprofil Then
				AddUW(uw.Select(Function(x) New UWRisikoprofil(doc, x.ms.Alternative)))
				AddEmptyRow(table)
			End If
			If UnternehmenswertParameter.UseSAQ Then
				AddUW(uw.Select(Function(x) New UWSEQ(doc, x.ms)))
				AddEmptyRow(table)
			End If
			' The two info rows take their labels from the first valuation only. Each row has an
			' empty first cell, then the caption, then a value cell that spans span - 1 columns.
			Dim infoRow As TableRow = table.AddRow()
			infoRow.AddCell()
			infoRow.AddCell(culture("VC.Risikoposition:"), False).align = ContentAlignment.MiddleLeft
			Dim b As TableCell = infoRow.AddCell(CulturePositionLabel.GetLabel(uw(0).u.risikobezug), False)
			b.colspan = span - 1
			b.align = ContentAlignment.MiddleLeft
			infoRow = table.AddRow()
			infoRow.AddCell()
			infoRow.AddCell(culture("VC.Ergebnisposition:"), False).align = ContentAlignment.MiddleLeft
			b = infoRow.AddCell(CulturePositionLabel.GetLabel(uw(0).u.ergebnisbezug), False)
			b.colspan = span - 1
			b.align = ContentAlignment.MiddleLeft
			AddEmptyRow(table)
		End If
	End Sub
End Class

<ReportAttribute("UWertErgebnisseMitAlternativen", "UWert Simulationsergebnisse mehrjährig mit Alternativen")>
Public Class UwertMixErgebnisse
	Inherits Evdavik.Aggr.RenderMixErgebnisse

	''' <summary>
	''' Created in SetDocument from the document handed in. It is Nothing until then.
	''' </summary>
	Protected m_uwdoc As UWDocument

	Public Sub New()

	End Sub

	Public Overrides Sub SetDocument(ByVal doc As Evdavik.Documents.IDocument)
		MyBase.SetDocument(doc)
		Me.m_uwdoc = New UWDocument(doc)
	End Sub

	''' <summary>
	''' The order of these calls sets the order of the row blocks in the table.
	''' </summary>
	Public Overrides Sub CreateContent()
		CreateWkt()
		EKBLine1()
		EKBLine2()
		Sicherheitsabschlag()
		Sicherheitsäquivalent()
		LQBedarf()
		WACCLine()
		RiskPriceLine()
	End Sub

	''' <summary>
	''' Stellt Informationen zur Wertkurve dar
	''' </summary>
	Protected Sub CreateWkt()
		' At most one of the three condition rows is marked: the one whose key equals
		' param.AbortCondition. If there is no parameter, none is marked.
		Dim param As ACParam = m_ac.Content
		Dim culture As ILocalizeString = _CentralServices.Translator(Evdavik.Central.Instance)
		MyBase.WktLine(culture("AC.Illiquiditaet"), "Illiquiditaet", Not param Is Nothing AndAlso param.AbortCondition = "Illiquiditaet")
		MyBase.WktLine(culture("AC.Ueberschuldung"), "Ueberschuldung", Not param Is Nothing AndAlso param.AbortCondition = "Ueberschuldung")
		MyBase.WktLine(culture("AC.Insolvenz"), "Insolvenz", Not param Is Nothing AndAlso param.AbortCondition = "Insolvenz")
	End Sub

	Protected Sub EKBLine1()
		Dim culture As ILocalizeString = _CentralServices.Translator(Evdavik.Central.Instance)
		Dim lastrow As TableRow = Nothing
		For Each alt As Integer In SelectedAlternatives.Selected
			' The third argument is True for every alternative except 0.
			Dim rm As New norlebex.UWert.Risikomengen(m_uwdoc, m_uwdoc.SimResultAlternative(alt), alt > 0)
			lastrow = table.AddRow
			' The localized format puts rm.Label at {0}. Amounts are written with 0 decimals in
			' m_currency.
			lastrow.AddCell(String.Format(culture("VC.Format{0} eines Jahres"), rm.Label), False).align = ContentAlignment.MiddleLeft
			If Not SingleMix Then lastrow.AddCell(MixName(alt), False).align = ContentAlignment.MiddleLeft
			For n As Integer = 0 To NumJahre - 1
				lastrow.AddCell(teldarel.common.numberformat.format(rm.EinjahresRisikomenge(n), 0, m_currency, -1, False), False)
			Next
		Next
		' Runs once after the loop, so only the last alternative's row gets the dark blue
		' 1.5-width line that closes the block. If no alternatives are selected, no line is drawn.
		If Not lastrow Is Nothing Then lastrow.BottomFrame = New Pen(Drawing.Color.DarkBlue, 1.5F)
	End Sub

	Protected Sub EKBLine2()
		Dim culture As ILocalizeString = _CentralServices.Translator(Evdavik.Central.Instance)
		Dim lastrow As TableRow = Nothing
		For Each alt As Integer In SelectedAlternatives.Selected
			Dim rm As New norlebex.UWert.Risikomengen(m_uwdoc, m_uwdoc.SimResultAlternative(alt), alt > 0)
			lastrow = table.AddRow
			' In this format, {2} is the label, {0} is the duration in years and {1} is
			' "blockweise" or "gleitend", taken from the blockweise flag.
			lastrow.AddCell(String.Format(culture("VC.Format{2} ({0} Jahre {1})"), m_uwdoc.UWParameter.Dauer, IIf(m_uwdoc.UWParameter.blockweise, "blockweise", "gleitend"), rm.Label), False).align = ContentAlignment.MiddleLeft
			If Not SingleMix Then lastrow.AddCell(MixName(alt), False).align = ContentAlignment.MiddleLeft
			For n As Integer = 0 To NumJahre - 1
				lastrow.AddCell(teldarel.common.numberformat.format(rm.MehrjahresRisikomenge(n), 0, m_currency, -1, False), False)
			Next
		Next
		If Not lastrow Is Nothing Then lastrow.BottomFrame = New Pen(Drawing.Color.DarkBlue, 1.5F)
	End Sub

	Protected Sub Sicherheitsabschlag()
		Dim culture As ILocalizeString = _CentralServices.Translator(Evdavik.Central.Instance)
		Dim lastrow As TableRow = Nothing
		For Each alt As Integer In SelectedAlternatives.Selected
			' A separate simulation-based model is built for each alternative.
			' Sicherheitsäquivalent repeats this construction for its own rows.
			Dim uw As New UWSEQ(m_uwdoc, MassnahmeSimulation.Create(m_uwdoc, alt))
			lastrow = table.AddRow()
			lastrow.AddCell(culture("VC.Sicherheitsabschlag"), False).align = ContentAlignment.MiddleLeft
			If Not SingleMix Then lastrow.AddCell(MixName(alt), False).align = ContentAlignment.MiddleLeft
			For n As Integer = 0 To NumJahre - 1
				' This row formats with m_uwdoc.Currency, while the risk-quantity rows use
				' m_currency.
				lastrow.AddCell(teldarel.common.numberformat.format(uw.SEAbschlag(n), 0, m_uwdoc.Currency, -1, False), False)
			Next
		Next
		If Not lastrow Is Nothing Then lastrow.BottomFrame = New Pen(Drawing.Color.DarkBlue, 1.5F)
	End Sub

	Protected Sub Sicherheitsäquivalent()
		Dim culture As ILocalizeString = _CentralServices.Translator(Evdavik.Central.Instance)
		Dim lastrow As TableRow = Nothing
		For Each alt As Integer In SelectedAlternatives.Selected
			Dim uw As New UWSEQ(m_uwdoc, MassnahmeSimulation.Create(m_uwdoc, alt))
			lastrow = table.AddRow()
			lastrow.AddCell(culture("VC.Sicherheitsäquivalent"), False).align = ContentAlignment.MiddleLeft
			If Not SingleMix Then lastrow.AddCell(MixName(alt), False).align = ContentAlignment.MiddleLeft
			For n As Integer = 0 To NumJahre - 1
				lastrow.AddCell(teldarel.common.numberformat.format(uw.SEquivalence(n), 0, m_uwdoc.Currency, -1, False), False)
			Next
		Next
		If Not lastrow Is Nothing Then lastrow.BottomFrame = New Pen(Drawing.Color.DarkBlue, 1.5F)
	End Sub

	Protected Sub LQBedarf()
		Dim culture As ILocalizeString = _CentralServices.Translator(Evdavik.Central.Instance)
		Dim lastrow As TableRow = Nothing
		For Each alt As Integer In SelectedAlternatives.Selected
			lastrow = table.AddRow()
			lastrow.AddCell(culture("VC.Liquiditaetsbedarf"), False).align = ContentAlignment.MiddleLeft
			If Not SingleMix Then lastrow.AddCell(MixName(alt), False).align = ContentAlignment.MiddleLeft
			For n As Integer = 0 To NumJahre - 1
				' If a year has no "MFreieLiquiditaet" result, it gets an empty cell.
				Dim f As Evdavik.Sim.Result = m_uwdoc.Sim.Result("MFreieLiquiditaet", n, alt)
				If f Is Nothing Then
					lastrow.AddCell()
				Else
					' Shows the quantile at the configured Niveau, with negatives raised to zero.
					' Example: quantile values of -200 and 350 are shown as 0 and 350.
					lastrow.AddCell(teldarel.common.numberformat.format(Math.Max(0, f.Quantilwert(m_uwdoc.UWParameter.Niveau)), 0, m_uwdoc.Currency, -1, False), False)
				End If
			Next
		Next
		If Not lastrow Is Nothing Then lastrow.BottomFrame = New Pen(Drawing.Color.DarkBlue, 1.5F)
	End Sub

	Protected Sub WACCLine()
		Dim culture As ILocalizeString = _CentralServices.Translator(Evdavik.Central.Instance)
		Dim lastrow As TableRow = Nothing
		For Each alt As Integer In SelectedAlternatives.Selected
			' Length is passed as -1. The model is built separately for each alternative.
			Dim uw As New Unternehmenswertmodell(m_uwdoc, alt, New Lengths(m_uwdoc, -1))
			lastrow = table.AddRow()
			lastrow.AddCell(culture("VC.WACC"), False).align = ContentAlignment.MiddleLeft
			If Not SingleMix Then lastrow.AddCell(MixName(alt), False).align = ContentAlignment.MiddleLeft
			For n As Integer = 0 To NumJahre - 1
				' WACC is printed with one decimal, unlike the amount rows, which use none. The run
				' simulates years past the valuation's phases, for which the model has no WACC (NaN):
				' those get an empty cell, as in LQBedarf.
				If Double.IsNaN(uw.WACC(n)) Then
					lastrow.AddCell()
				Else
					lastrow.AddCell(teldarel.common.numberformat.format(uw.WACC(n), numberstyle._1, m_currency, -1, False), False)
				End If
			Next
		Next
		If Not lastrow Is Nothing Then lastrow.BottomFrame = New Pen(Drawing.Color.DarkBlue, 1.5F)
	End Sub

	Protected Sub RiskPriceLine()
		Dim culture As ILocalizeString = _CentralServices.Translator(Evdavik.Central.Instance)
		Dim lastrow As TableRow = Nothing
		For Each alt As Integer In SelectedAlternatives.Selected
			Dim uw As New MarktRisiko(m_uwdoc.UWParameter, m_uwdoc.doc)
			lastrow = table.AddRow()
			lastrow.AddCell(culture("VC.MehrperiodigerRisikopreis"), False).align = ContentAlignment.MiddleLeft
			If Not SingleMix Then lastrow.AddCell(MixName(alt), False).align = ContentAlignment.MiddleLeft
			For n As Integer = 0 To NumJahre - 1
				' Risk prices use the same one-decimal style as WACC, while the amount rows use
				' none.
				lastrow.AddCell(teldarel.common.numberformat.format(uw.Risikopreis(n), numberstyle._1, m_currency, -1, False), False)
			Next
		Next
		If Not lastrow Is Nothing Then lastrow.BottomFrame = New Pen(Drawing.Color.DarkBlue, 1.5F)
	End Sub
End Class
