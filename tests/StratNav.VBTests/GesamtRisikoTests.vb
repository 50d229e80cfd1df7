' Builds a document with a currency, a risk inventory of one L risk (relevance 5) and one M risk
' (relevance 3), and the overall-risk extension, then checks the GesamtRisiko chart, report and
' nodes against it. The chart test sends revenue, fixed costs, equity and debt through
' GesamtRisikoChart.update and reads the plotted levels, texts and advice. The node tests store a
' GRData in the document under GesamtRisikoExtension.GR and check that the report, the input form
' and the display form read or write it.
Imports Evdavik.Documents
Imports GesamtRisiko
Imports norlebex.Risiken
Imports teldarel.data

''' <summary>025 GesamtRisiko: the overall-risk indicator from the L/M risks and the four figures.</summary>
Public Class GesamtRisikoTests
    ''' <summary>The document's currency, as the program's general extension provides it.</summary>
    Private Class WaehrungExtension
        Inherits Extension
        Public Sub New()
            ' AutoCreate lets the document create the currency member on demand, without the test
            ' storing a value.
            AddSpecification(New MemberSpecification("currency", GetType(teldarel.common.currency), "Währung") With {.AutoCreate = True})
        End Sub
    End Class

    Private Shared Function Dokument() As IDocument
        Dim t As New DocTemplate()
        t.RegisterExtension(New WaehrungExtension())
        t.RegisterExtension(New RisikoExtension())
        t.RegisterExtension(New GesamtRisikoExtension())
        Dim doc As New XMLBasedDocument(t)
        Dim inventar As New Risikoinventar()
        For Each r In {New Risiko With {.titel = "Ausfall Großkunde", .cat = "L", .Relevanz = New relevanz(5)},
                       New Risiko With {.titel = "Preisverfall", .cat = "M", .Relevanz = New relevanz(3)}}
            inventar.add(r)
        Next
        ' The inventory is stored under the key of RI.Risikoinventar, where the risk extension
        ' keeps it.
        doc(CStr(RI.Risikoinventar)) = inventar
        Return doc
    End Function

    <Fact>
    Public Sub IndicatorCombinesRiskLevelsCostAndDebtStructure()
        Dim chart As New GesamtRisikoChart()
        Dim data As New GRData With {.umsatz = 1000, .fixkosten = 400, .eigenkapital = 100, .fremdkapital = 300}
        Dim advice = chart.update(data, Dokument())
        ' L: PoD 5% -> level 4 (shown 5); M: PoD 0.1% -> level 0; fixed costs 40% -> 2; debt 3 + 1 = 4 -> 2;
        ' total (4 + 0 + 2) * 0.4 * 4 = 9.6 -> level 1
        Assert.Equal(New Single() {5, 1, 3, 3, 2}, Enumerable.Range(0, 5).Select(Function(i) chart.Row(0)(i).Y).ToArray())
        ' The fixed-cost text is 400 / 1000 written as a percentage.
        Assert.Equal("40%", chart.Row(0).Text(2))
        ' The expected total is formatted with "0.0" in the current culture, so the check holds
        ' whatever decimal separator that culture uses.
        Assert.Equal(9.6.ToString("0.0"), chart.Row(0).Text(4))
        Assert.StartsWith("Sie können sich erlauben, eine chancenorientierte Strategie zu verfolgen, die auch mit einem etwas", advice)
    End Sub

    <Fact>
    Public Sub ReportShowsTheAdviceTheFiguresAndTheLMRisks()
        ' The shared category list is replaced so that L and M resolve to the names "Leistung" and
        ' "Markt" in the risk table. The change stays in effect for later tests.
        Risikokategorien.Instance = New Risikokategorien With {.katalog = {New Risikokategorie With {.sign = "L", .bezeichnung = "Leistung"}, New Risikokategorie With {.sign = "M", .bezeichnung = "Markt"}}}
        Dim doc = Dokument()
        doc(GesamtRisikoExtension.GR) = New GRData With {.umsatz = 1000, .fixkosten = 400, .eigenkapital = 100, .fremdkapital = 300}
        Dim node As New GesamtRisikoNode With {.Document = doc}
        Dim p = node.CreateRenderInfo(True)
        ' The render infos come in order: the advice label at index 1, then the figures table,
        ' then the market-risk table. SetData fills them from the document.
        node.SetData(p)
        Assert.StartsWith("Sie können sich erlauben", CType(p(1), Evdavik.Render.LabelRenderInfo).text)
        ' Both tables are laid out before their text is read.
        Using bmp As New System.Drawing.Bitmap(10, 10), g = System.Drawing.Graphics.FromImage(bmp)
            Dim args As New Evdavik.Render.RenderLayoutArgs(g, 600, 800, 800, True)
            CType(p(2), RenderFinanzzahlen).RenderTable(args)
            CType(p(3), RenderGesamtRisikoMarkt).RenderTable(args)
        End Using
        Assert.Contains("Fremdkapital", CType(p(2), RenderFinanzzahlen).table.TextString("|"c))
        ' the L and M risks of relevance 3 or more, with their relevance
        Dim risks = CType(p(3), RenderGesamtRisikoMarkt).table.TextString("|"c)
        Assert.Contains("Leistung|Ausfall Großkunde|5", risks)
        Assert.Contains("Markt|Preisverfall|3", risks)
    End Sub

    <Fact>
    Public Sub InputNodeWritesTheTypedFiguresIntoTheDocument()
        Dim doc = Dokument()
        Dim node As New GesamtRisikoInputNode With {.Document = doc}
        Dim form = CType(node.control(), UmsatzInput)
        ' The figures are typed into the input form. FromForm must then write a GRData with the
        ' same revenue and fixed costs into the document.
        form.SetValue(New GRData With {.umsatz = 2500, .fixkosten = 1000})
        node.FromForm()
        Dim data = CType(doc(GesamtRisikoExtension.GR), GRData)
        Assert.Equal(2500.0, data.umsatz)
        Assert.Equal(1000.0, data.fixkosten)
    End Sub
    <Fact>
    Public Sub DisplayNodeShowsTheFiguresOfTheDocument()
        Dim doc = Dokument()
        doc(GesamtRisikoExtension.GR) = New GRData With {.umsatz = 1000, .fremdkapital = 300}
        Dim node As New GesamtRisikoDisplayNode With {.Document = doc}
        node.ToForm()
        ' The expected text uses the "N" format of the current culture, the same format the
        ' display applies.
        Assert.Equal(1000.0.ToString("N"), node.control().Controls.Find("Umsatz", True)(0).Text)
        Assert.Equal(300.0.ToString("N"), node.control().Controls.Find("Fremdkapital", True)(0).Text)
    End Sub
End Class
