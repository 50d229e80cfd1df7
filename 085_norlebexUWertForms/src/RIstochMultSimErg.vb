Imports System.Drawing
Imports Evdavik
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Render
Imports Evdavik.Elements.Table
Imports norlebex.UWert
Imports Evdavik.Documents
Imports Evdavik.Services

''' <summary>
''' Simulation results for year t in two columns: the run's expected values (mix 0) of the position, the
''' multiple, the net book value and the exit price in year t (m_uw.Year); empty before a run. SetData must
''' run before RenderTable.
''' </summary>
Public Class RIstochMultSimErg
	Inherits Render.TableRenderInfo
	Implements Render.IRenderDocument

	'-- Variablen, die bei SetData gesetzt werden --'
	Private m_doc As uwdocument
	Private m_uw As EndwertMethode

	Public Sub New()
	End Sub
	
	Protected Overridable ReadOnly Property Title As String
		Get
			Return Central.Instance.Translator()("VC.SimulationsergebnisseErwartungswerte")
		End Get
	End Property
	
	Public Sub SetDocument(doc As Documents.IDocument) Implements Render.IRenderDocument.SetDocument
    End Sub

	Public Overrides Sub RenderTable(r As RenderLayoutArgs)
		table = New TableDef()
		table.align = ContentAlignment.MiddleRight
		table.Columns(0).maxwidth = 300

		'-- Titel-'
		With table.AddRow()
			.beginheader = True
		End With

		'-- Spaltenköpfe
		With table.AddRow
			.CopyProperties(TableStyles.Header)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			With .AddCell(Central.Instance.Translator()("VC.SimulationsergebnisseErwartungswerte"))
				.colspan = 2
				.bold = True
			End With
		End With


		'-- Beachtete Position in Jahr t --'
		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			' The translated text is a format string, and {0} receives m_uw.Year. A translation
			' with an index above {0} throws FormatException, and one without {0} drops the year.
			.AddCell(String.Format(Central.Instance.Translator()("VC.FormatBeachtetePositionJahrT"),m_uw.Year))
			.AddCell(Text(Mw(m_uw.Position)))
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(Central.Instance.Translator()("VC.Multiplikator"))
			.AddCell(Text(Mw(Positionen.EndwertPreis) / Mw(m_uw.Position)))
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(String.Format(Central.Instance.Translator()("VC.FormatNBVJahrT"),m_uw.Year))
			.AddCell(Text(Mw("nettobankverbindlichkeiten")))
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(String.Format(Central.Instance.Translator()("VC.FormatUnsichererExitPreis"),m_uw.Year))
			.AddCell(Text(Mw(Positionen.EndwertPreis)))
		End With

                TableStyles.DefaultTableFrame(table)
		table.Render(r.g)
		' Same two-pass sizing as the other tables: measure, fix the value columns to the wider
		' width, render again.
		table.Columns(1).fixedwidth = Math.Max(table.Columns(1).realwidth, table.Columns(2).realwidth)
		table.Columns(2).fixedwidth = table.Columns(1).fixedwidth
		table.KeepAllTogether()
		table.Render(r.g)
	End Sub

	Public Sub SetData(doc As UWDocument, uw As EndwertMethode)
		m_doc = doc
		m_uw = uw
	End Sub

	''' <summary>The run's expected value of a result in year t, NaN without it.</summary>
	Private Function Mw(name As String) As Double
		Dim r = m_doc.SimResultAlternative(0).Result(name, m_uw.Year)
		Return If(r Is Nothing, Double.NaN, r.mw)
	End Function

	''' <summary>A value cell's text: empty for NaN (not simulated).</summary>
	Friend Shared Function Text(v As Double) As String
		Return If(Double.IsNaN(v), String.Empty, v.ToString("N2"))
	End Function
End Class
