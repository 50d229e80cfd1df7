' Builds the stochastic-multiple report as one paragraph of five table parts. SetData feeds all of
' them from one UWDocument, created once from the paragraph's document. The four stochastic tables
' get the Endwert method from the document's parameters, while the PE part is fixed to
' OhneMassnahmen.
Imports norlebex.uprofil.data
Imports Evdavik.Render
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Documents

<ReportAttribute("ReportStochastischerMultiplikator", "Bewertungsmodell stochastischer Multiplikator")> _
Public Class ReportStochastischerMultiplikatort
	Inherits Paragraph

	''' <summary>
	''' The order of Add fixes the indexes 0 to 4 cast in SetData. Change both together.
	''' </summary>
	Public Sub New()
		Add(New RIstochMultInputParam())
		Add(New RIstochMultSimErg())
		Add(New RIstochMultUntRisk())
		Add(New RIstochMultWertBerechnung())
		Add(New ReportPEBewertung())

	End Sub

    Public Overrides Sub SetData(ri As Paragraph)
        Dim doc As New UWDocument(ri.Document)
        CType(ri(0), RIstochMultInputParam).setdata(doc, doc.UWParameter.Endwert)
        CType(ri(1), RIstochMultSimErg).setdata(doc, doc.UWParameter.Endwert)
        CType(ri(2), RIstochMultUntRisk).setdata(doc, doc.UWParameter.Endwert)
        CType(ri(3), RIstochMultWertBerechnung).setdata(doc, doc.UWParameter.Endwert)
        CType(ri(4), ReportPEBewertung).SetData(doc, UWertAlternative.OhneMassnahmen)
    End Sub

End Class
