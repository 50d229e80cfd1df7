Imports System.Drawing
Imports Evdavik
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Render
Imports Evdavik.Elements.Table
Imports norlebex.UWert
Imports Evdavik.Documents
Imports Evdavik.Services

''' <summary>
''' Simulation results for year t in two columns. Only the labels use data (m_uw.Year), so SetData
''' must run before RenderTable, and the second column holds empty cells.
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
			.AddCell(String.Empty)
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(Central.Instance.Translator()("VC.Multiplikator"))
			.AddCell(String.Empty)
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(String.Format(Central.Instance.Translator()("VC.FormatNBVJahrT"),m_uw.Year))
			.AddCell(String.Empty)
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(String.Format(Central.Instance.Translator()("VC.FormatUnsichererExitPreis"),m_uw.Year))
			.AddCell(String.Empty)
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
End Class
