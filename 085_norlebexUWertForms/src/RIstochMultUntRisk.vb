Imports System.Drawing
Imports Evdavik
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Render
Imports Evdavik.Elements.Table
Imports norlebex.UWert
Imports Evdavik.Documents
Imports Evdavik.Services

''' <summary>
''' Company risks after a run (mix 0): the sale price risk (the exit price's risk amount as the certainty
''' equivalent takes it, SAQRisikoprofil.Verlust) and the equity need (the one-year risk amount in t=0 that
''' UWEndwert's equity endowment takes); empty before a run. SetData must run before RenderTable.
''' </summary>
Public Class RIstochMultUntRisk
	Inherits Render.TableRenderInfo
	Implements Render.IRenderDocument

	'-- Variablen, die bei SetData gesetzt werden --'
	Private m_doc As uwdocument
	Private m_uw As EndwertMethode

	Public Sub New()
	End Sub
	
	Protected Overridable ReadOnly Property Title As String
		Get
			Return Central.Instance.Translator()("VC.BewertungsmodellStochastischerMultiplikator")
		End Get
	End Property
	
	Public Sub SetDocument(doc As Documents.IDocument) Implements Render.IRenderDocument.SetDocument
	End Sub

	Public Overrides Sub RenderTable(r As RenderLayoutArgs)
		table = New TableDef()
		table.align = ContentAlignment.MiddleRight
		table.Columns(0).maxwidth = 300
		Dim w() As Double = {Double.NaN, Double.NaN}
		If m_doc.SimResultAlternative(0).Simulated Then
			Dim e As New UWEndwert(m_doc, 0)
			w = {New SAQRisikoprofil(e.u, m_doc.doc).Verlust(m_doc.SimResultAlternative(0).Result(Positionen.EndwertPreis, m_uw.Year)), e.EKB.EinjahresRisikomenge(0)}
		End If

		'-- Titel-'
		With table.AddRow()
			.beginheader = True
		End With

		'-- Spaltenköpfe
		With table.AddRow
			.CopyProperties(TableStyles.Header)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			With .AddCell(Central.Instance.Translator()("VC.RiskoInDemUnternehmen"))
				' Spans the label and value columns of every following row.
				.colspan = 2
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
			.AddCell(Central.Instance.Translator()("VC.Verkaufspreisrisiko"))
			.AddCell(RIstochMultSimErg.Text(w(0)))
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(Central.Instance.Translator()("VC.Eigenkapitalbedarf"))
			.AddCell(RIstochMultSimErg.Text(w(1)))
		End With


                TableStyles.DefaultTableFrame(table)
		table.Render(r.g)
		' Same two-pass sizing: measure first, then fix columns 1 and 2 to the wider width and
		' render again.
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
