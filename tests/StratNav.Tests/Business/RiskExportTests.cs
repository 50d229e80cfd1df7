/*
 * Tests for the Word risk report. Each export test builds a document through AktuellesDokument,
 * which also makes it the program's current document, then calls WordExport.CreateReport with the
 * template next to the test assembly. It then reopens the written file with the Open XML SDK to
 * check its text or shading. The constructor installs a translator and a distribution in the
 * shared Central registry before each test. One test skips the document and checks the order of
 * the paragraph-mark run properties built by WordGenerator.Structural.
 */
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;
using Evdavik;
using Evdavik.Documents;
using norlebex.Risiken;
using RiskExport;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
    /// <summary>060 RiskExport: the Word risk report (command RisikoberichtWord) filled into the shipped template.</summary>
    public class RiskExportTests
    {
        /// <summary>
        /// The template is resolved from the test assembly's own folder, so the path holds wherever
        /// the runner copies the build output.
        /// </summary>
        static readonly string Dir = Path.GetDirectoryName(typeof(RiskExportTests).Assembly.Location);
        static readonly string Template = Path.Combine(Dir, "Templates", "Risikobericht.docx");

        public RiskExportTests()
        {
            // xUnit creates a new instance per test, so this runs before every test; with
            // MissingKey set to ReturnKey, a lookup of an untranslated key yields the key itself.
            Central.Instance.Set(Sole.Translator, (ILocalizeString)new Evdavik.GlobalRes.LocalizedStrings { MissingKey = Evdavik.GlobalRes.LocalizedStrings.MissingKeyMode.ReturnKey });
            var reg = (Evdavik.Distribution.Distributions)Central.Instance.Get(Evdavik.Distribution.Sole.Distributions);
            // The distribution registry lives in Central and outlives each test instance, so
            // registration is guarded by GetSafe to add it only once.
            if (reg.GetSafe("fix") == null) reg.Register(new Evdavik.Distribution.Fix());
        }

        /// <summary>The document's currency member (in the program registered by 039's Unternehmen extension).</summary>
        class WaehrungExtension : Extension
        {
            public WaehrungExtension() { AddSpecification(new MemberSpecification("currency", typeof(teldarel.common.currency), "Währung") { AutoCreate = true }); }
        }

        /// <summary>The program's current document with these risks (the export reads NavBase.Program.CurrentDocument).</summary>
        static XMLBasedDocument AktuellesDokument(params Risiko[] risiken)
        {
            var t = new DocTemplate();
            t.RegisterExtension(new RisikoExtension());
            t.RegisterExtension(new WaehrungExtension());
            var doc = new XMLBasedDocument(t);
            var ri = new Risikoinventar();
            // Risikoinventar.add takes its argument by ref, and a foreach iteration variable
            // cannot be passed by ref, so each risk is first copied into the local x.
            foreach (var r in risiken) { var x = r; ri.add(ref x); }
            doc[RI.Risikoinventar] = ri;
            // An empty insurance collection is stored up front; the shading test later adds its
            // policy to this same object through doc.Get.
            doc[RI.Versicherungen] = new Versicherungen();
            // Replaces the current-document information in the shared Central instance, so every
            // call overrides the document left by an earlier test.
            Central.Instance.Set(Only.CurrentDocumentInformation, (IDocumentInformation)new Evdavik.BasicApp.CurrentDocument { Document = doc });
            return doc;
        }

        static Risiko NeuesRisiko(string titel, string cat, double wkt, double schaden)
        {
            var r = new Risiko { titel = titel, cat = cat, Risikobeschreibung = titel + " beschrieben" };
            // Only loss entry 2 is filled: its frequency gets wkt and its damage a fixed value,
            // e.g. 0.1 and 1,000,000 for the warehouse fire.
            r.schaeden[2].haeufigkeit = wkt;
            r.schaeden[2].Damage.FixedValue = schaden;
            return r;
        }

        [Fact]
        public void TheWordRiskReportWritesTheRisksIntoTheTemplate()
        {
            AktuellesDokument(NeuesRisiko("Brand im Lager", "BETRIEB", 0.1, 1000000), NeuesRisiko("Ausfall Lieferant", "MARKT", 0.2, 50000));
            // A fixed file name in the temp folder, so each run overwrites the previous report.
            var report = Path.Combine(Path.GetTempPath(), "RiskExportTests.docx");

            Assert.Equal(QueryExportDataResult.Success, WordExport.CreateReport(Template, report));

            using (var word = WordprocessingDocument.Open(report, false))
            {
                var text = word.MainDocumentPart.Document.Body.InnerText;
                Assert.Contains("Brand im Lager", text);
                Assert.Contains("Ausfall Lieferant beschrieben", text);
                // The template placeholder must be gone from the body, i.e. replaced by the
                // generated risk analysis.
                Assert.DoesNotContain("{{Risikoanalyse}}", text);
            }
        }

        [Fact]
        public void AnEmptyRiskInventoryGivesNoReport()
        {
            AktuellesDokument();
            var report = Path.Combine(Path.GetTempPath(), "RiskExportTestsEmpty.docx");

            // With no risks the export reports EmptyResult instead of Success; the test does not
            // look at the output file.
            Assert.Equal(QueryExportDataResult.EmptyResult, WordExport.CreateReport(Template, report));
        }

        [Fact]
        public void UnderlineFollowsTheSizeInParagraphMarkProperties()
        {
            var p = RiskExport.WordGenerator.Structural.CreateParagraphProperties("Arial", 20, RiskExport.WordGenerator.Structural.Format.Bold | RiskExport.WordGenerator.Structural.Format.Underline);
            // Expected child order: fonts, bold (b, bCs), size (sz, szCs), then underline u, so
            // underline must come after the size elements.
            Assert.Equal(new[] { "rFonts", "b", "bCs", "sz", "szCs", "u" }, p.ParagraphMarkRunProperties.ChildElements.Select(e => e.LocalName));
        }

        [Fact]
        public void TheSollIstComparisonIsShadedWithHexColours()
        {
            var risiko = NeuesRisiko("Brand im Lager", "BETRIEB", 0.1, 1000000);
            var v = new Versicherung { police = "Feuer", Soll = VersicherungSoll.versichernundselbsttragen, Ist = VersicherungIst.vorhanden };
            AktuellesDokument(risiko).Get(RI.Versicherungen).Add(v);
            // The preventive measure points to the insurance through its vid, which ties the
            // policy to this risk.
            risiko.praeventiv.Add(new PraeventiveMassnahme { Art = Massnahme.ArtVersicherung, versicherung = v.vid });
            var report = Path.Combine(Path.GetTempPath(), "RiskExportTestsSollIst.docx");
            var kategorien = Risikokategorien.Instance;
            // The global category catalogue is swapped for one entry matching the risk's "BETRIEB"
            // category, and the finally block restores the saved instance so later tests see the
            // original.
            Risikokategorien.Instance = new Risikokategorien { katalog = new[] { new Risikokategorie { sign = "BETRIEB", bezeichnung = "Betrieb" } } };
            try
            {
                Assert.Equal(QueryExportDataResult.Success, WordExport.CreateReport(Template, report));
            }
            finally
            {
                Risikokategorien.Instance = kategorien;
            }

            using (var word = WordprocessingDocument.Open(report, false))
            {
                // Shading can sit in the body or in the style definitions, so fills from both
                // parts are collected.
                var fills = word.MainDocumentPart.Document.Body.Descendants<Shading>().Concat(word.MainDocumentPart.StyleDefinitionsPart.Styles.Descendants<Shading>())
                    .Select(s => s.Fill.Value).ToList();
                Assert.Contains("FFC000", fills);
                // Every fill, not just the expected one, must be a six-digit hex colour such as
                // "FFC000".
                Assert.All(fills, f => Assert.Matches("^[0-9A-Fa-f]{6}$", f));
            }
        }
    }
}
