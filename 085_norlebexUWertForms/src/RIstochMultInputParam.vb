' Lays out the input parameters of the stochastic-multiple valuation as a four-column table: a
' label column and up to three value columns. SetData stores the document and the Endwert method,
' and RenderTable reads both without checks, so SetData must run first. Values come from three
' places: the method (position, year, factor triangle, adjustment, time parameter), the document's
' parameters (market risk premium, confidence level, diversification factor) and the last actual
' annual statement (equity). The table is rendered twice, once to measure and once with fixed
' widths.
Imports System.Drawing
Imports Evdavik
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Render
Imports Evdavik.Elements.Table
Imports norlebex.UWert
Imports Evdavik.Documents
Imports Evdavik.Services

Public Class RIstochMultInputParam
	Inherits Render.TableRenderInfo
	Implements Render.IRenderDocument

	'-- Variablen, die bei SetData gesetzt werden --'
	Private m_doc As uwdocument
	''' <summary>
	''' Must be a RisikoprofilMethode at render time, because RenderTable casts it to read Position,
	''' and CType throws InvalidCastException for any other type.
	''' </summary>
	Private m_uw As EndwertMethode

	Public Sub New()
	End Sub

	Protected Overridable ReadOnly Property Title As String
		Get
			Return Central.Instance.Translator()("VC.BewertungsmodellStochastischerMultiplikator")
		End Get
	End Property
	
	''' <summary>
	''' Empty, so this part takes its data only through SetData, never from the document passed
	''' here.
	''' </summary>
	Public Sub SetDocument(doc As Documents.IDocument) Implements Render.IRenderDocument.SetDocument
	End Sub

	Public Overrides Sub RenderTable(r As RenderLayoutArgs)
		table = New TableDef()
		table.align = ContentAlignment.MiddleRight
		table.Columns(0).maxwidth = 300

		'-- Titel
			With table.AddRow()
				' Each value row below is preceded by an empty row marked beginheader and is
				' itself marked endheader, the same pairing the title and column head use; new
				' rows should keep it.
				.beginheader = True
			End With

		'-- Spaltenköpfe
		With table.AddRow
			.CopyProperties(TableStyles.Header)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			With .AddCell(Central.Instance.Translator()("VC.Inputparameter"))
				' Spans all four columns: the label plus the three value columns of the
				' Min/Warsch/Max row.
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
			.AddCell(Central.Instance.Translator()("VC.BeachtetePosition"))
			' colspan 3 joins the three value columns, so single values stretch under the whole
			' factor triangle.
			.AddCell(CType(m_uw,RisikoprofilMethode).Position).colspan =3
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(Central.Instance.Translator()("VC.BeachtetesJahr"))
			' Shown as t plus the year; for example, Year 5 gives t=5.
			.AddCell(String.Format("t={0}",m_uw.Year)).colspan =3
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(Central.Instance.Translator()("VC.VerteilungMultiplikator"))
			' The gray brush marks these three cells as sub-headings of the factor triangle, whose
			' values follow column by column in the next row.
			.AddCell(Central.Instance.Translator()("VC.Min")).brush = System.Drawing.Brushes.Gray
			.AddCell(Central.Instance.Translator()("VC.Warsch")).brush = System.Drawing.Brushes.Gray
			.AddCell(Central.Instance.Translator()("VC.Max")).brush = System.Drawing.Brushes.Gray
		End With

		
		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			' The empty label puts FaktorMin, FaktorPlan and FaktorMax under Min, Warsch and Max.
			.AddCell(String.Empty)
			.AddCell(m_uw.FaktorMin.ToString)
			.AddCell(m_uw.FaktorPlan.ToString)
			.AddCell(m_uw.FaktorMax.ToString)
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(Central.Instance.Translator()("VC.Erwartungswerte"))
			.AddCell(m_uw.Anpassung.ToString).colspan=3
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(Central.Instance.Translator()("VC.Zeitparameter"))
			.AddCell(m_uw.Zeitparameter.ToString).colspan =3
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(Central.Instance.Translator()("VC.Markrisikoprämie(einperiodig)"))
            ' Market risk premium as market-portfolio return minus rlz, shown as a percent with
            ' one decimal; for example, 0.08 - 0.03 = 0.05 gives 5.0 % in the current culture's
            ' format.
            .AddCell( (m_doc.UWParameter.RenditeMarktportfolio - m_doc.UWParameter.rlz).ToString("P1") ).colspan =3
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(Central.Instance.Translator()("VC.KonfidenzNiveau"))
			.AddCell(m_doc.UWParameter.Niveau.ToString).colspan =3
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(Central.Instance.Translator()("VC.Diversifikationsfaktor"))
			.AddCell(m_doc.UWParameter.Diversifikationsfaktor.ToString).colspan =3
		End With

		With table.AddRow()
			.beginheader = True
		End With

		With table.AddRow()
			.CopyProperties(TableStyles.Regular)
			.align = ContentAlignment.MiddleCenter
			.endheader = True
			.AddCell(Central.Instance.Translator()("VC.Eigenkapital(t=-1)"))
			' Equity of the last actual annual statement, read by key from its property provider;
			' the cast throws if letzter is not a PropertyProvider.
			.AddCell(CType(m_doc.doc.IstJahresabschluesse.letzter,Evdavik.Properties.PropertyProvider)("eigenkapital").ToString).colspan =3
		End With

                TableStyles.DefaultTableFrame(table)
		' The first render only measures real widths. Columns 1 and 2 are then fixed to the wider
		' of the two (80 and 120 both become 120), kept together on one page and rendered again;
		' column 3 keeps its measured width.
		table.Render(r.g)
		table.Columns(1).fixedwidth = Math.Max(table.Columns(1).realwidth, table.Columns(2).realwidth)
		table.Columns(2).fixedwidth = table.Columns(1).fixedwidth
		table.KeepAllTogether()
		table.Render(r.g)
	End Sub

	Public Sub SetData(doc As UWDocument, uw As EndwertMethode)
		' Only the references are stored; nothing is copied or checked.
		m_doc = doc
		m_uw = uw
	End Sub
End Class
