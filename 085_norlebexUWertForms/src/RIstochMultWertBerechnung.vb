' Renders the t=0 value calculation from one UWEndwert built on alternative 0. RenderTable first
' fills a six-slot result array, which stays all NaN unless SimResultAlternative(0) reports a run.
' It then adds the title and column-head rows and one row per item, each preceded by an empty
' beginheader row. The formula and calculation columns hold empty strings throughout. Only the
' result column carries numbers, formatted by RIstochMultSimErg.Text so that NaN prints as
' nothing. SetData must have stored the document first, since RenderTable reads m_doc unchecked.
Imports System.Drawing
Imports Evdavik
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Render
Imports Evdavik.Elements.Table
Imports norlebex.UWert
Imports Evdavik.Documents
Imports Evdavik.Services

''' <summary>
''' Value calculation for t=0 in four columns: label, formula, calculation, result. Light-gray bold
''' rows open the sections exit price, distributions, equity endowment and company value; their result
''' is the run's value in t=0 (UWEndwert, mix 0), the company value the sum of the three, empty before a
''' run. Regular rows below them carry the details: the distributions' uncertain and certain parts.
''' </summary>
Public Class RIstochMultWertBerechnung
	Inherits Render.TableRenderInfo
	Implements Render.IRenderDocument

	'-- Variablen, die bei SetData gesetzt werden --'
	Private m_doc As uwdocument
	Private m_uw As EndwertMethode

	Public Sub New()
	End Sub
	
	Protected Overridable ReadOnly Property Title As String
		Get
			Return Central.Instance.Translator()("VC.WertberechnungFürT=0")
		End Get
	End Property
	
	Public Sub SetDocument(doc As Documents.IDocument) Implements Render.IRenderDocument.SetDocument
	End Sub

	Public Overrides Sub RenderTable(r As RenderLayoutArgs)
		table = New TableDef()
		table.align = ContentAlignment.MiddleRight
		table.Columns(0).maxwidth = 300
		' Slots: 0 exit-price base value, 1 distributions, 2 equity endowment, 3 company value, 4
		' the uncertain part and 5 the certain part of the distributions. They stay NaN when
		' nothing was simulated, so every result cell prints empty.
		Dim w() As Double = {Double.NaN, Double.NaN, Double.NaN, Double.NaN, Double.NaN, Double.NaN}
		If m_doc.SimResultAlternative(0).Simulated Then
			Dim e As New UWEndwert(m_doc, 0)
			Dim sicher, unsicher As Double
			' sicher and unsicher start at 0 and are read in this initializer after
			' UWEndwertAusschuettung. VB evaluates array initializer elements left to right, so
			' that call runs before slots 4 and 5 are taken.
			w = {e.UWEndwertGrundwert(), e.UWEndwertAusschuettung(sicher, unsicher), e.UWEndwertAusstattung(), e.Unternehmenswert(), unsicher, sicher}
		End If

		'-- Titel --'
		With table.AddRow()
			.beginheader = True
		End With

		'-- Spaltenköpfe
		With table.AddRow
			.CopyProperties(TableStyles.Header)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			With .AddCell(Central.Instance.Translator()("VC.WertberechnungFürT=0"))
				' Spans the four columns: label, formula, calculation and result.
				.colspan = 4
				.bold = True
			End With			
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			' The empty label cell places the three headings over formula, calculation and result.
			.AddCell(String.Empty)
			.AddCell(Central.Instance.Translator()("VC.Formel")).bold = True
			.AddCell(Central.Instance.Translator()("VC.Berechnung")).bold = True
			.AddCell(Central.Instance.Translator()("VC.Ergebnis")).bold = True
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			' Light gray marks a section row whose result is the section value; the regular rows
			' after it give its parts.
			.brush = System.Drawing.Brushes.LightGray
			With .AddCell(Central.Instance.Translator()("VC.ExitPreis"))
				.bold = True
			End With
			.AddCell(String.Empty)
			.AddCell(String.Empty)
			.AddCell(RIstochMultSimErg.Text(w(0)))
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			' Label only: all three value cells stay empty, with or without a run.
			.AddCell(Central.Instance.Translator()("VC.WertExitPreisT=0"))
			.AddCell(String.Empty)
			.AddCell(String.Empty)
			.AddCell(String.Empty)
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.brush = System.Drawing.Brushes.LightGray
			With .AddCell(Central.Instance.Translator()("VC.Ausschuettungen"))
				.bold = True
			End With
			.AddCell(String.Empty)
			.AddCell(String.Empty)
			.AddCell(RIstochMultSimErg.Text(w(1)))
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(Central.Instance.Translator()("VC.WertUnsichererAusschüttungen"))
			.AddCell(String.Empty)
			.AddCell(String.Empty)
			' Slot 4, the uncertain part filled through the UWEndwertAusschuettung call.
			.AddCell(RIstochMultSimErg.Text(w(4)))
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(Central.Instance.Translator()("VC.WertSichererAusschüttungen"))
			.AddCell(String.Empty)
			.AddCell(String.Empty)
			' Slot 5, the certain part from the same call.
			.AddCell(RIstochMultSimErg.Text(w(5)))
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.brush = System.Drawing.Brushes.LightGray
			With .AddCell(Central.Instance.Translator()("VC.Eigenkapitalausstattung"))
				.bold = True
			End With
			.AddCell(String.Empty)
			.AddCell(String.Empty)
			' Slot 2, from UWEndwertAusstattung.
			.AddCell(RIstochMultSimErg.Text(w(2)))
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(Central.Instance.Translator()("VC.WertRisikogerechteAusstattung"))
			.AddCell(String.Empty)
			.AddCell(String.Empty)
			.AddCell(String.Empty)
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.brush = System.Drawing.Brushes.LightGray
			With .AddCell(Central.Instance.Translator()("VC.Unternehmenswert"))
				.bold = True
			End With
			.AddCell(String.Empty)
			.AddCell(String.Empty)
			' Slot 3, taken from e.Unternehmenswert() and not summed here.
			.AddCell(RIstochMultSimErg.Text(w(3)))
		End With

                TableStyles.DefaultTableFrame(table)
		table.Render(r.g)
		' After the measuring render, the formula and calculation columns get the same width (90
		' and 60 both become 90); the result column keeps its own width.
		table.Columns(1).fixedwidth = Math.Max(table.Columns(1).realwidth, table.Columns(2).realwidth)
		table.Columns(2).fixedwidth = table.Columns(1).fixedwidth
		table.KeepAllTogether()
		table.Render(r.g)
	End Sub

	''' <summary>
	''' Only stores the references.
	''' </summary>
	Public Sub SetData(doc As UWDocument, uw As EndwertMethode)
		m_doc = doc
		m_uw = uw
	End Sub
End Class
