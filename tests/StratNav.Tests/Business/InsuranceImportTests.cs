/*
 * Tests the insurance import end to end in memory. Xlsx writes a one-sheet workbook with
 * ClosedXML, Read turns it into Insurance records through ExcelImporter, and
 * VersicherungImporter.Import adds them to a document's Versicherungen list. The importer looks up
 * each coverage name in the categories of the catalogue the constructor puts into
 * Central.Instance, and it returns its row errors rather than throwing. Reading a cell of the
 * wrong type throws instead, before Import is called.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ClosedXML.Excel;
using Evdavik;
using Evdavik.ExcImport;
using Evdavik.Framework.Katalog;
using InsuranceImport;
using norlebex.Risiken;
using teldarel.data;
using Xunit;

namespace StratNav.Tests
{
    /// <summary>045 InsuranceImport: insurances from an .xlsx sheet into the document (command ImportVersicherungen).</summary>
    public class InsuranceImportTests
    {
        /// <summary>The program catalogue with the insurance categories only.</summary>
        class Katalog : IKatalog
        {
            /// <summary>
            /// Returned by Get only under the name "Versicherungskategorien"; any other name yields
            /// null.
            /// </summary>
            public versicherungskategorien Kategorien;
            public T Get<T>(string name) where T : class => name == "Versicherungskategorien" ? Kategorien as T : null;
            public T Get<T>(Key<Cat, T> key) where T : class => Get<T>(key.Name);
            public bool ContainsElement(string key) => key == "Versicherungskategorien";
            public void AddRange(IEnumerable<IKatalogElement> elements) { }
            public void Add(IKatalogElement element) { }
            public void Clear() { }
            public IKatalogElement this[IDType<Cat> key] => null;
            public IEnumerable<IKatalogElement> Elements => new IKatalogElement[0];
        }

        /// <summary>
        /// xUnit builds a new instance for each test, so the catalogue in the shared Central
        /// singleton is set again before every test.
        /// </summary>
        public InsuranceImportTests()
        {
            // The category index becomes the imported kategorie: Feuer and Sturm map to 1,
            // Betriebshaftpflicht to 2, and an unlisted coverage such as Glas maps to none.
            Central.Instance.Set(Sole.Catalog, (IReadOnlyCatalog)new Katalog { Kategorien = new versicherungskategorien { items = new[]
            {
                new Versicherungskategorie { index = 1, name = "Sach", policen = new[] { "Feuer", "Sturm" } },
                new Versicherungskategorie { index = 2, name = "Haftung", policen = new[] { "Betriebshaftpflicht" } },
            } } });
        }

        /// <summary>
        /// The column titles for row 1, in the same order as the values Row supplies.
        /// </summary>
        static readonly string[] Header = { "Deckungsumfang", "Versicherungssumme", "Selbstbehalt", "Höchstentschädigung", "Versicherer", "VS-Nr.", "Prämie", "Beginn", "Ende", "Besonderheiten" };

        /// <summary>
        /// The insurer has spaces around it so the test can check they are trimmed ("Allianz"). The
        /// premium is an object so that a text value can be passed.
        /// </summary>
        static object[] Row(string umfang, object praemie) =>
            new object[] { umfang, 1000000.0, 5000.0, 2000000.0, " Allianz ", "VS-1", praemie, new DateTime(2024, 1, 1), new DateTime(2025, 1, 1), "keine" };

        /// <summary>An .xlsx with a header row and the given rows, written with ClosedXML as Excel would.</summary>
        static byte[] Xlsx(params object[][] rows)
        {
            using (var wb = new XLWorkbook())
            {
                var ws = wb.AddWorksheet("Policen");
                // ClosedXML cells are 1-based: the header goes in row 1 and the data from row 2.
                for (int c = 0; c < Header.Length; c++) ws.Cell(1, c + 1).Value = Header[c];
                for (int r = 0; r < rows.Length; r++)
                    for (int c = 0; c < rows[r].Length; c++) ws.Cell(r + 2, c + 1).Value = XLCellValue.FromObject(rows[r][c]);
                var ms = new MemoryStream();
                wb.SaveAs(ms);
                return ms.ToArray();
            }
        }

        // Each read closes its stream, as the dialog and Import.Run each open the file anew.
        static Insurance[] Read(byte[] xlsx) =>
            ExcelImporter.Import(new MemoryStream(xlsx), ExcelImporter.GetWorkSheets(new MemoryStream(xlsx)).Single());

        static Evdavik.Documents.IDocument Dokument()
        {
            var t = new Evdavik.Documents.DocTemplate();
            t.RegisterExtension(new RisikoExtension());
            var doc = new Evdavik.Documents.XMLBasedDocument(t);
            doc[RI.Versicherungen] = new Versicherungen();
            return doc;
        }

        [Fact]
        public void InsurancesAreImportedFromAnXlsxAppendedOrOverwritten()
        {
            var doc = Dokument();
            // The existing entry tells Append, which keeps it first, from Overwrite, which drops
            // it.
            doc.Get(RI.Versicherungen).Add(new Versicherung { police = "Alt" });

            // A null result means every row found its category.
            Assert.Null(VersicherungImporter.Import(Read(Xlsx(Row("Feuer", 1200.0), Row("Betriebshaftpflicht", 800.0))), doc, ImportMode.Append));

            var vs = doc.Get(RI.Versicherungen).items;
            Assert.Equal(new[] { "Alt", "Feuer", "Betriebshaftpflicht" }, vs.Select(v => v.police));
            var feuer = vs[1];
            Assert.Equal(1, feuer.kategorie);
            Assert.Equal(2, vs[2].kategorie);
            Assert.Equal("Allianz", feuer.gesellschaft);
            Assert.Equal(1200.0, feuer.praemieSng);
            Assert.Equal(5000.0, feuer.SelbstbehaltSng);
            Assert.Equal(new DateTime(2025, 1, 1), feuer.ende);

            // Overwrite replaces the whole list, so "Alt", "Feuer" and "Betriebshaftpflicht" are
            // gone.
            VersicherungImporter.Import(Read(Xlsx(Row("Sturm", 300.0))), doc, ImportMode.Overwrite);
            Assert.Equal("Sturm", doc.Get(RI.Versicherungen).items.Single().police);
        }

        [Fact]
        public void ARowWithABadValueIsReported()
        {
            // A text premium stops the whole sheet (Import.Run reports ImportVersicherungen.Error4).
            var ex = Assert.Throws<InvalidOperationException>(() => Read(Xlsx(Row("Feuer", 100.0), Row("Sturm", "viel"))));
            // The error message names the column with the bad value.
            Assert.Contains("Prämie", ex.Message);

            // A coverage no category lists is returned as a row error (Error3); the other rows are added.
            var doc = Dokument();
            // "Glas" comes back as the single inner exception, while "Feuer" from the same sheet
            // is still added.
            var errors = VersicherungImporter.Import(Read(Xlsx(Row("Feuer", 100.0), Row("Glas", 50.0))), doc, ImportMode.Append);
            Assert.Contains("Glas", Assert.Single(errors.InnerExceptions).Message);
            Assert.Equal("Feuer", doc.Get(RI.Versicherungen).items.Single().police);
        }
    }
}
