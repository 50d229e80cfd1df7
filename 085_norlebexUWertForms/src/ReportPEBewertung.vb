' Compares a static valuation today with the simulated one in three columns, then adds financing
' and rating rows. The host may set the document through SetDocument and the alternative through
' the Alternative property in either order. Whichever comes second reruns SetData, mapping the
' alternative to 0 or 1 via Mod 2. SetData fills m_uwparameter, which the rating row needs, so a
' document must be set before rendering.
Imports System.Drawing
Imports System.Linq
Imports norlebex.UWert
Imports Evdavik
Imports Evdavik.Render
Imports Evdavik.Elements.Table
Imports norlebex.uprofil.data
Imports Evdavik.Documents
Imports teldarel.common.currency
Imports Evdavik.Aggr
Imports Evdavik.Services

Public Class ReportPEBewertung
		Inherits Render.TableRenderInfo
		Implements Render.IRenderDocument
		Implements Evdavik.Aggr.IAlternativeChild
	
		Private m_doc As uwdocument
		''' <summary>
		''' SetData fills it with the matching position, year and document.
		''' </summary>
		Private m_wd As New WACCData
		Private m_uwparameter As FastWrap(Of UnternehmenswertParameter)
		Private m_mix As Integer
	
		Public Overrides Sub RenderTable(r As RenderLayoutArgs)
			table = New TableDef()
			table.align = ContentAlignment.MiddleRight
			table.Columns(0).maxwidth = 300
			
			'-- Titel
			With table.AddRow()
				.CopyProperties(TableStyles.Title)
				.AddCell(Title).colspan = 3
				.beginheader = True
			End With
			
			'-- Spaltenköpfe
			With table.AddRow
				.CopyProperties(TableStyles.Header)
				.align = ContentAlignment.MiddleCenter
				.AddCell(String.Empty)
				.endheader = True
				.AddCell(Central.Instance.Translator()("VC.Statisch(Heute)"))
				.AddCell(Central.Instance.Translator()("VC.Simulation(Zukunft)"))
			End With

			'-- Kopfbewertung --'
			Dim stat As UWMultiplikatorStatisch
			' Both valuations are built for alternative index 0, independent of m_mix.
			Dim simu As New UWEndwert(m_doc,0)
			With table.AddRow()
				.AddCell(Central.Instance.Translator()("VC.Bewertung")).bold=true
				stat = New UWMultiplikatorStatisch(m_doc,0)
				Dim kbwert = stat.Unternehmenswert
				.AddCell(kbwert.ToString("N2"))
				.AddCell(RIstochMultSimErg.Text(simu.Unternehmenswert()))
			End With

			'-- Finanzierung des Kaufpreises --'
			With table.AddRow()
				.AddCell(Central.Instance.Translator()("VC.FinanzierungDesKaufpreises")).bold=true
				Dim msg As String = String.Empty
				Dim pef = stat.PEFinanzierungStatisch(msg)
				' NaN means no financing figure. The message, if any, is shown in red; with NaN
				' and no message the row has only its label.
				If Double.IsNaN(pef) Then
                    If Not String.IsNullOrEmpty(msg) Then .AddCell(msg).textcolor = Color.Red
                Else
                    .AddCell(pef.ToString("N2"))
                End If
			End With

			'-- Ausfallwahrscheinlichkeit (Rating) --'
			With table.AddRow()
				.AddCell(Central.Instance.Translator()("VC.Ausfallwahrscheinlichkeit(Rating)")).bold = True
				' Static column only; this row and the financing row leave the simulation column
				' empty.
				.AddCell(teldarel.common.currency.percentonedigit.Format( stat.PERatingStatisch(m_uwparameter.Content)))
			End With

                TableStyles.DefaultTableFrame(table)
			table.Render(r.g)
			table.Columns(1).fixedwidth = Math.Max(table.Columns(1).realwidth, table.Columns(2).realwidth)
			table.Columns(2).fixedwidth = table.Columns(1).fixedwidth
			table.KeepAllTogether()
			table.Render(r.g)
		End Sub
	
		Protected Overridable ReadOnly Property Title As String
			Get
				Return Central.Instance.Translator()("VC.PEBewertung")
			End Get
		End Property
	
		Public Sub SetDocument(doc As Documents.IDocument) Implements Render.IRenderDocument.SetDocument
			m_doc = New uwdocument(doc)
			' For example, m_mix 3 gives 3 Mod 2 = 1, so UWertAlternative value 1.
			SetData(m_doc, CType(m_mix Mod 2, UWertAlternative))
		End Sub
	
		Public Property Alternative As Integer Implements Aggr.IAlternativeChild.Alternative
			Get
				Return m_mix
			End Get
			Set
				m_mix = value
				If m_doc IsNot Nothing Then SetData(m_doc,CType(value Mod 2,UWertAlternative))
			End Set
		End Property

        Public Sub SetData(doc As uwdocument,mix As UWertAlternative)
			m_uwparameter = VC.UWPARAMETER.Wrap(doc.doc)
			For Each x As Bemessungsgrundlage In Bemessungsgrundlage.Positionen
                ' The first position whose member string equals the Endwert method's Position
                ' wins; without a match, MultGL keeps its earlier value. Endwert must be a
                ' RisikoprofilMethode for the cast.
                If CType(x.member, String) = CType(m_uwparameter.Content.Endwert, RisikoprofilMethode).Position Then
                    m_wd.MultGL = x
                    Exit For
                End If
            Next
            m_wd.MultJahr = m_uwparameter.Content.Multiplikator.Year
            m_doc = doc
            m_wd.SetDocument(doc, CInt(mix))
		End Sub
	End Class
