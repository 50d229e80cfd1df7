/*
 * Tests the FinanzNav imports of risk-factor definitions and correlations from an object range,
 * the cash-flow report, the financial rating function and the rating options page. Range wraps a
 * 2D array as an import source anchored at cell A1. Several tests replace Central's console,
 * current document or catalogue, and these stay set for later tests in the process. Finanzrating
 * builds a small "Sim" template and a statement, then evaluates IKRatingFunction's property on it.
 * The options-page test edits the same IKRating instance that Finanzrating then reads.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Framework.Katalog;
using Evdavik.Properties;
using Evdavik.Render;
using norlebex.FinanzNav.IKRating;
using teldarel.data;
using norlebex.FinanzNav;
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;
using Xunit;

namespace StratNav.Tests
{
    /// <summary>026 norlebex.FinanzNav: the risk-factor imports from an Excel range.</summary>
    public class FinanzNavTests
    {
        /// <summary>
        /// With the anchor at A1, cells are named as in Excel, so the third column of row 2 is C2.
        /// </summary>
        static ImportKredite.ObjectImport Range(object[,] data) => new ImportKredite.ObjectImport(data, ImportKredite.ObjectImport.FromCellName("A1"));

        [Fact]
        public void RiskFactorDefinitionsAreImportedAndReplaceByID()
        {
            var fi = new Faktoreninventar();
            IKImport.ReadRFDef(fi, Range(new object[,]
            {
                { "EUR3M", "", "Sigma", 0.02 },
                { "USDKurs", "", "", null },
                { "eur3m", "", "Sigma", 0.03 },      // same id: replaces the first row
            }));

            // "eur3m" replaces "EUR3M" in its first place, keeping the later spelling and Sigma
            // 0.03. The row with no parameter is still imported.
            Assert.Equal(new[] { "eur3m", "USDKurs" }, System.Array.ConvertAll(fi.__Faktoren, f => f.id));
            Assert.Equal(0.03, fi.__Faktoren[0].Parameter["Sigma"]);
        }

        class Lines : IConsole
        {
            /// <summary>
            /// Only prompts are recorded, and every question is answered Cancel.
            /// </summary>
            public readonly List<string> Prompts = new List<string>();
            public void Log(string message, ConsoleCategory category) { }
            public void Prompt(string message, ConsoleCategory category) => Prompts.Add(message);
            public ConsoleResult Question(string message, ConsoleResult possibleResults, ConsoleCategory category) => ConsoleResult.Cancel;
            public void Status(StatusMessage message) { }
        }

        [Fact]
        public void CorrelationsAreImportedAndABadRowIsSkipped()
        {
            var console = new Lines();
            // The console is set in Central so the import's messages land in Prompts.
            Central.Instance.Set(Sole.Console, (IConsole)console);
            var fi = new Faktoreninventar();
            IKImport.ReadRFKorr(fi, Range(new object[,]
            {
                { "EUR3M", "USD3M", 0.4 },
                { "EUR3M", "CHF3M", 1.5 },           // out of range: row ignored
            }));

            Assert.Equal(0.4, fi.korrelationen["EUR3M", "USD3M"]);
            Assert.False(fi.korrelationen.HasElement("EUR3M", "CHF3M"));
            // Exactly one prompt is given, naming cell C2, where the value 1.5 lies.
            Assert.StartsWith("Fehler in C2, Zeile ignoriert", Assert.Single(console.Prompts));
        }

        /// <summary>
        /// Each space-separated name becomes a double value template.
        /// </summary>
        static PropertyValueTemplate[] Values(string names) => names.Split(' ').Select(n => (PropertyValueTemplate)new PropertyDataTemplate<double>(n)).ToArray();

        [Fact]
        public void CashFlowReportComparesTheLastTwoStatements()
        {
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(NavBase.Program).TypeHandle);
            var t = new PropertyTemplate<Jahresabschluss>("Ist");
            // the statement's label is read as the member "bezeichnung"
            t.AddValues(new[] { new PropertyReadonlyPropertyTemplate(typeof(Jahresabschluss).GetProperty("bezeichnung")) });
            t.AddValues(Values("EBITDA delta_Sozialkapital_LfrRückstellungen Finanzergebnis EuESteuern delta_Vorraete delta_LL_Forderungen delta_sontFord delta_LL_Verbind delta_sonst_Kfr_Verb ZugaengeAV AbgaengeAV delta_Kapital delta_Auschüttung EinlagenEntnahmen delta_Gllsch_Darl delta_lgfr_Kredite delta_kfr_Kredite delta_lfr_Konzernverb WPundLiMi Sozialkapital sonstigeLangfristigeRckstl vorratsvermoegen ForderungenLuL ForderungenKonzern ForderungenSonstige VerbindlichkeitenLuL DiverseKurzfrVerbindlichkeiten"));
            t.Initialize();
            var ist = new Jahresabschluesse(t);
            // Two statements: Sozialkapital rises from 50 to 60 and stock from 100 to 300. EBITDA,
            // Finanzergebnis and taxes are equal in both.
            foreach (var (sozial, vorrat) in new[] { (50.0, 100.0), (60.0, 300.0) })
            {
                var ja = ist.CreateJahresabschluss();
                ja["EBITDA"] = 300; ja["Finanzergebnis"] = -20; ja["EuESteuern"] = 40;
                ja["Sozialkapital"] = sozial; ja["vorratsvermoegen"] = vorrat;
                ist.Add(ja);
            }
            // as ReportCashflowNode.SetData passes the previous and the current statement
            var r = new RenderCashflow();
            r.SetData(new norlebex.uprofil.JJdoc(new teldarel.common.currency(), new norlebex.uprofil.JTree(ist.ItemArray), 0, 0));
            using (var bmp = new Bitmap(10, 10))
            using (var g = Graphics.FromImage(bmp))
                r.RenderTable(new RenderLayoutArgs(g, 600, 800, 800, true));
            string text = r.table.TextString('|');

            // from the result: 300 EBITDA + 10 more provisions - 20 - 40 taxes; 200 more stock uses cash
            Assert.Matches(@"Mittelfluss aus dem Result\|[^\d-]*250\b", text);
            // The 250 from the result minus the 200 tied up in more stock leaves 50.
            Assert.Matches(@"Mittelfluss aus laufender Geschäftstätigkeit\|[^\d-]*50\b", text);
        }

        /// <summary>One ratio (equity ratio): PD = exp(-10 * ratio); grade A below a PD of 0.5, else B.</summary>
        static IKRating Rating() => new IKRating
        {
            branchen = new Branche[0],
            transformation = new[] { new ScoreTransformation { kennzahl = "ekquote", b = 1, d = -10, gewicht = 1, StdAbw = 1 } },
            pd1 = new PD1 { grenze = 1000, multiplikator1 = 1 },
            pd2 = new PD2(),
            Groessenanpassung = new Groessenanpassung { grenze = 1e12 },
            stufen = new[] { new PDStufe { stufe = "A", PDAbsolut = 0.01 }, new PDStufe { stufe = "B", Minimum = 0.5, PDAbsolut = 0.2 } },
        };

        /// <summary>The simulated statement's "Finanzrating" (FNExtension installs the function in the "Sim" template;
        /// the compiled template creates and initializes its property as here).</summary>
        static double Finanzrating(IKRating ik, double ekquote)
        {
            var dt = new DocTemplate();
            dt.RegisterExtension(new norlebex.Unternehmen.AllgExtension());      // the document currency
            var doc = new XMLBasedDocument(dt);
            // The new document becomes Central's current document, replacing any earlier one.
            Central.Instance.Set(Only.CurrentDocumentInformation, (IDocumentInformation)new Evdavik.BasicApp.CurrentDocument { Document = doc });
            var t = new PropertyTemplate<Jahresabschluss>("Sim");
            t.AddValues(Values("ekquote umsatz umsatzerloese"));
            t.Initialize();
            var ja = (Jahresabschluss)t.CreateProvider(true);
            ja["ekquote"] = ekquote;
            var property = new IKRatingFunction(ik).CreateProperty(null);
            // The property is initialized on the template before GetValue reads the statement.
            property.Initialize(t);
            return property.GetValue(ja);
        }

        [Fact]
        public void FinanzratingIsThePDOfTheGradeOfTheScoredRatios()
        {
            Assert.Equal(0.01, Finanzrating(Rating(), 0.3));    // PD exp(-3) = 0.05
            Assert.Equal(0.2, Finanzrating(Rating(), 0.03));    // PD exp(-0.3) = 0.74
        }

        class Katalog : IKatalog
        {
            public readonly Dictionary<string, object> Items = new Dictionary<string, object>();
            public T Get<T>(string name) where T : class => Items.TryGetValue(name, out var o) ? o as T : null;
            public T Get<T>(Key<Cat, T> key) where T : class => Get<T>(key.Name);
            public bool ContainsElement(string key) => Items.ContainsKey(key);
            public void AddRange(IEnumerable<IKatalogElement> elements) { }
            public void Add(IKatalogElement element) { }
            public void Clear() { }
            public IKatalogElement this[IDType<Cat> key] => null;
            public IEnumerable<IKatalogElement> Elements => new IKatalogElement[0];
        }

        [Fact]
        public void RatingOptionsPageEditsTheCatalogue()
        {
            var ik = Rating();
            Central.Instance.Set(Sole.Catalog, (IReadOnlyCatalog)new Katalog { Items = { ["RN.Rating"] = ik } });
            // The page shows the rating catalogue entry as XML in a single TextBox.
            var page = new IKRatingPageDefinition().CreatePage(null, null);
            var text = page.Controls.OfType<TextBox>().Single();

            // Lowering grade B's Minimum to 0.04 moves the PD of 0.05 at ratio 0.3 into grade B,
            // so the rating becomes 0.2.
            text.Text = text.Text.Replace("<Minimum>0.5</Minimum>", "<Minimum>0.04</Minimum>");
            // Apply changes the catalogue's IKRating itself, which is why the same instance now
            // rates 0.2.
            Assert.True(((IKRatingEditor)page).Apply());
            Assert.Equal(0.2, Finanzrating(ik, 0.3));

            text.Text = "<IKRating>";                         // broken XML: the configuration stays
            Assert.False(((IKRatingEditor)page).Apply());
            // After the failed Apply, B's Minimum keeps the 0.04 set before.
            Assert.Equal(0.04, ik.stufen[1].Minimum);
        }
    }
}
