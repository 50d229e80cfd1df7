' Loads the checklist catalogues shipped in the test output's Config folder and checks the
' reports, forms and scores built from them. A test first calls LoadCatalogue, then builds a
' document whose member holds ChecklisteUnterlagenRating answers through Doc. Rows lays out a
' render table and flattens it into "|"-joined rows, so the expected output can be compared as
' strings. The loaded catalogue is kept in the shared Central registry, so later loads add to it
' rather than replace it.
Imports System.Windows.Forms
Imports System.Drawing
Imports Evdavik
Imports Evdavik.Documents
Imports Evdavik.Infrastructure.Attributes
Imports Evdavik.Render
Imports StratNav.Frame.Katalog

Public Class ChecklistTests
    ''' <summary>Loads the shipped catalogue of an extension's ConfigFile attribute the way the program reads plain XML catalogue files.</summary>
    Private Shared Sub LoadCatalogue(ByVal extension As Type, ByVal file As String)
        ' Only the first ConfigFile attribute is read. Indexing throws if the extension type
        ' carries none.
        Dim attr = DirectCast(extension.GetCustomAttributes(GetType(ConfigFileAttribute), False)(0), ConfigFileAttribute)
        Dim spec As New KatalogSpecification()
        spec.Add(attr.Name, attr.TargetType)
        Dim raw As New RawKatalog(spec)
        raw.ReadXMLFiles(Path.Combine(Path.GetDirectoryName(GetType(ChecklistTests).Assembly.Location), "Config", file))
        ' A Katalog that is already registered is reused and the new catalogue is added to it. A
        ' new one is registered only on the first load.
        Dim k = TryCast(Central.Instance.Get(Sole.Catalog), Katalog)
        If k Is Nothing Then
            k = New Katalog()
            Central.Instance.Set(Of IReadOnlyCatalog)(Sole.Catalog, k)
        End If
        k.Add(raw.TryLoadUnused(spec(attr.Name)))
        Central.Instance.Set(Of ILocalizeString)(Sole.Translator, New Evdavik.GlobalRes.DesignTimeStrings())
    End Sub

    ''' <summary>A document with the extension's member set to the given answers (id, answer).</summary>
    Private Shared Function Doc(ByVal ext As Extension, ByVal member As String, ParamArray answers() As Object) As IDocument
        Dim t As New DocTemplate()
        t.RegisterExtension(ext)
        Dim d As New XMLBasedDocument(t)
        Dim cur As New norlebex.CLibua.ChecklisteUnterlagenRating()
        ' The answers alternate between a document id and an answer number, read two at a time. An
        ' odd count would fail when answers(i + 1) is read.
        For i = 0 To answers.Length - 1 Step 2
            cur(CStr(answers(i))).answer = CInt(answers(i + 1))
        Next
        d(member) = cur
        Return d
    End Function

    Private Shared Function Rows(ByVal r As TableRenderInfo) As List(Of String)
        ' RenderTable needs a Graphics to measure text, so a tiny bitmap supplies one for a 600 ×
        ' 800 layout.
        Using bmp As New Bitmap(10, 10), g = Graphics.FromImage(bmp)
            r.RenderTable(New RenderLayoutArgs(g, 600, 800))
        End Using
        Return r.table.rows.Select(Function(row) String.Join("|", row.cells.Select(Function(c) c.text))).ToList()
    End Function

    <Fact>
    Public Sub CLibuaReportListsTheMissingImportantDocumentsWithTheirAnswer()
        LoadCatalogue(GetType(norlebex.CLibua.CLibuaExtension), "NORLEBEX.CLIBUA.xml")
        Dim r As New norlebex.CLibua.RenderCUR()
        ' JA1, PL1 and UM1 are answered 1 and do not appear, and neither do the categories left
        ' with no rows. The category headings are one-cell rows. JA2 (2) and FI1 (3) are listed
        ' with their answer text.
        r.SetDocument(Doc(New norlebex.CLibua.CLibuaExtension(), "NORLEBEX.CLIBUA", "JA1", 1, "JA2", 2, "PL1", 1, "UM1", 1, "FI1", 3))
        Assert.Equal(New List(Of String) From {"Jahresabschluss", "Aktuelle betriebswirtschaftliche Auswertung (BWA)|teilweise vorhanden",
                                              "Finanzierung", "Kreditverträge und Sicherheitenübersicht|nicht vorhanden"}, Rows(r))
    End Sub

    <Fact>
    Public Sub CLibuaReportOfUnimportantDocumentsSaysCompleteWhenAllArePresent()
        LoadCatalogue(GetType(norlebex.CLibua.CLibuaExtension), "NORLEBEX.CLIBUA.xml")
        Dim r As New norlebex.CLibua.RenderCUR2()
        r.SetDocument(Doc(New norlebex.CLibua.CLibuaExtension(), "NORLEBEX.CLIBUA", "JA3", 1, "PL2", 1, "UM2", 1, "UM3", 1, "FI2", 1))
        ' Once every unimportant document is answered 1, the table collapses to the single row
        ' "CUR.Complete".
        Assert.Equal(New List(Of String) From {"CUR.Complete"}, Rows(r))
    End Sub

    <Fact>
    Public Sub CLibuaFormWritesTheChosenAnswer()
        LoadCatalogue(GetType(norlebex.CLibua.CLibuaExtension), "NORLEBEX.CLIBUA.xml")
        Dim cat = norlebex.CLibua.katalog.CUR.categories(0)
        Dim data As New norlebex.CLibua.ChecklisteUnterlagenRating()
        Dim f As New norlebex.CLibua.FormCLibua(cat) With {.data = data}
        ' This is the second combo box in the first child control of a form built for the
        ' catalogue's first category. Selecting index 2 must store the answer 2 for the category's
        ' second document, so the list index is the answer number.
        Dim box = f.Controls(0).Controls.OfType(Of ComboBox)().ElementAt(1)
        box.SelectedIndex = 2
        Assert.Equal(2, data(cat.documents(1).id).answer)
    End Sub

    <Fact>
    Public Sub BankTalkChecklistListsTheCatalogueDocumentsNotPresent()
        LoadCatalogue(GetType(norlebex.CLibua.CLibuaExtension), "NORLEBEX.CLIBUA.xml")
        ' The report reads the CLibua catalogue loaded above, while the document stores the
        ' answers under the TELDAREL.CUR member.
        Dim r As New teldarel.CUR.RenderCUREmpfehlung()
        ' answered "teilweise" (2) does not count as present
        r.SetDocument(Doc(New teldarel.CUR.CURExtension(), "TELDAREL.CUR", "JA1", 1, "JA2", 1, "JA3", 1, "PL1", 1, "PL2", 2, "UM1", 1, "UM2", 1, "UM3", 1))
        ' Every document answered 1 is omitted. Documents with no answer at all (the financing
        ' ones) are listed with their category heading, just like PL2.
        Assert.Equal(New List(Of String) From {"Planung", "Investitionsplanung", "Finanzierung", "Kreditverträge und Sicherheitenübersicht", "Leasing- und Mietverträge"}, Rows(r))
    End Sub

    <Fact>
    Public Sub CLImmoReportRatesEachQuestionCategoryAndTheTotal()
        LoadCatalogue(GetType(norlebex.CLImmo.CLImmoExtension), "NORLEBEX.CLIMMO.xml")
        Dim d = Doc(New norlebex.CLImmo.CLImmoExtension(), "NORLEBEX.CLIMMO", "LA1", 2, "LA2", 5, "OB1", 7, "VM1", 6)
        Dim r As New norlebex.CLImmo.RenderCUR()
        r.SetDocument(d)
        Dim lines = Rows(r)
        ' The answer rows carry an empty text in their second cell because a RatingCell draws the
        ' rating there, as the IsType check below confirms.
        Assert.Equal({"Lage|", "Makrolage (Region, Wirtschaftskraft)|", "Mikrolage (Verkehrsanbindung, Umfeld)|"}, lines.Take(3))
        Assert.Equal("Summe|", lines(lines.Count - 2))
        Assert.IsType(Of norlebex.CLImmo.RatingCell)(r.table.rows(0).cells(1))
        Dim cur = DirectCast(d("NORLEBEX.CLIMMO"), norlebex.CLibua.ChecklisteUnterlagenRating)
        Dim cats = norlebex.CLImmo.katalog.CUR.categories
        ' unanswered questions stay out of the means; a category without answers has none
        Assert.Equal(3.5, cats(0).Score(cur))
        Assert.Equal(7.0, cats(1).Score(cur))
        Assert.Equal(5.0, norlebex.CLImmo.katalog.CUR.Score(cur))
    End Sub

    <Fact>
    Public Sub CLImmoHistogramShowsTheShareOfEachAnswer()
        LoadCatalogue(GetType(norlebex.CLImmo.CLImmoExtension), "NORLEBEX.CLIMMO.xml")
        Dim d = Doc(New norlebex.CLImmo.CLImmoExtension(), "NORLEBEX.CLIMMO", "LA1", 2, "LA2", 2, "OB1", 7, "VM1", 6)
        Dim report As New norlebex.CLImmo.HistogrammeReport() With {.Document = d}
        Using bmp As New Bitmap(800, 600), g = Graphics.FromImage(bmp)
            ' The report is rendered and its first statement drawn before that statement's chart
            ' is read.
            report.RenderDisplay(g, New SizeF(600, 400))
            report.Statements()(0).Draw(g, 0, False)
        End Using
        Dim chart = DirectCast(report.Statements()(0), norlebex.CLImmo.RenderVerteilung).chart
        ' the share of each answer: 2 of 4 answers are "riskant" (2)
        Assert.Equal({"2=0.5", "6=0.25", "7=0.25"}, chart.Row(0).points.Select(Function(x) x.xvalue & "=" & x.yvalue.ToString(Globalization.CultureInfo.InvariantCulture)))
    End Sub
End Class
