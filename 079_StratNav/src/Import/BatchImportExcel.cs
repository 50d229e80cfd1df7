/*
 * Imports a batch of companies' financial statements from an Excel range, builds a three-year plan
 * for each, runs a simulation, saves each one as its own document and writes risk figures for all
 * of them to a CSV. CmdBatchImportExcel drives the process. ImportExcelBatch turns spreadsheet
 * rows into ImportedJA entries, and the loop loads each entry into the current document through
 * the cached rdoc wrapper. KeepQuote scales plan items to the grown revenue, and the Result,
 * Wahrscheinlichkeit and Risikokennzahlen readers gather per-period figures into an OverallResults
 * table. SplitRange, StrToInt and PointToStr convert between cell names and zero-based column/row
 * points for the import error message.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using NavBase;
using teldarel.data;
using teldarel.MJPlanung;
using teldarel.uprofil.data.Import;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.DropZone;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace StratNav.Import
{
    public class BatchImportExcel
    {
        /// <summary>
        /// Cached wrapper, rebuilt by rdoc whenever the current document has changed.
        /// </summary>
        private RDoc m_rdoc;
        protected RDoc rdoc
        {
            get
            {
                // Comparing doc with the current document keeps the wrapper from pointing at a
                // document the user has since switched away from.
                if (m_rdoc == null || m_rdoc.doc != Program.CurrentDocument)
                    m_rdoc = new RDoc(Program.CurrentDocument);
                return m_rdoc;
            }
        }

        protected IDocument unt
        {
            get { return Program.CurrentDocument; }
        }

        public void CmdBatchImportExcel()
        {
            try
            {
                // Entries arrive in spreadsheet row order, and the pairing below relies on
                // consecutive rows that share a name.
                var JAs = ImportExcelBatch(rdoc.Jahresabschluesse);
                var fm = new FormBatchImport();
                var fs = SimResult.Findings.Wrap(unt);
                // Thirteen CSV labels, in the same order as the thirteen values built per period
                // below; the Bed.* labels head the values read with the keys ending in 2.
                var oridx = new OverallResults(){items = new string[]{
                "Finanzrating","FinanzratingPDVor",
                "Ueberschuldung","Insolvenz","Illiquiditaet",
                "Bed.Ueberschuldung","Bed.Insolvenz", "Bed.Illiquiditaet",
                "EBitMarge","RAC","RORACE","MaxKreditrahmen","EKDeckung"}};
                // Starts at 1, so the CSV header has at least one block of columns even when
                // nothing was imported.
                int maxyears = 1;

                for (var i=0; i<JAs.Count; i++)
                {
                    var ja = JAs[i];
                    fm.Label1.Text = string.Format("{0}: {1}", i + 1, ja.name);
                    // The statements and plans are emptied for each company, so only this
                    // company's data is simulated and saved.
                    rdoc.Jahresabschluesse.Clear(true);
                    rdoc.Jahresabschluesse.Add(ja.ja);
                    rdoc.planungen.Clear(true);
                    var templ = ja.ja;
                    // A following row with the same name becomes the first plan year instead of a
                    // new company, and the index skips it. For example, rows A, A, B give company
                    // A with an actual and a given plan year, and company B with only an actual
                    // year.
                    if (i < JAs.Count - 1 && JAs[i + 1].name == ja.name)
                    {
                        i++;
                        ja = JAs[i];
                        rdoc.planungen.Add(ja.ja);
                        templ = ja.ja;
                    }
                    // Plans are filled up to three years. Each is a copy of the previous one made
                    // through the global plan template, moved one year on and given the imported
                    // payout ratio.
                    while (rdoc.planungen.Length < 3)
                    {
                        // Holds the previous year so KeepQuote and the stock carry-over can read
                        // it after templ is replaced by the copy.
                        var nuw = templ;
                    templ = (teldarel.data.Jahresabschluss)templ.CreateCopy((Evdavik.Properties.IPropertyProviderCreator)Evdavik.Services._GlobalTemplates.GlobalTemplates(Evdavik.Central.Instance).plantemplate);
                    templ.AddYears(1);
                    templ.JAManager = ja.ja.JAManager;
                    templ.IsPrevPinned = true;
                    templ["ausschuettungsquote"] = ja.aq;
                        // Growth applies only when this is the first plan and no plan row was
                        // imported. For example, revenue 100 with wachstum 0.05 gives 105, and
                        // KeepQuote then scales costs and working capital by 1.05.
                        if (rdoc.planungen.Length == 0)
                        {
                        templ.GrowItem("umsatz", 1.0 + ja.wachstum);
                        KeepQuote(templ, nuw, templ["umsatz"]);
                        // Semi-finished stock is the previous year's stock plus this year's change
                        // in inventory.
                        templ["VorraeteHalbprodukte"] = nuw["VorraeteHalbprodukte"] + templ["bestandsveraenderungen"];
                    }
                    rdoc.planungen.Add(templ);
                    }
                    // m_rdoc was already set by the rdoc accesses above, so the field can be used
                    // directly.
                    RunSimulation rs = new RunSimulation(SimulationFrame.Frames["UWert"],
                        m_rdoc.doc, new DefaultObserver());
                    fm.m_sim = rs;
                    // The form starts the simulation and is shown modally, so the code below runs
                    // only after the dialog closes.
                    fm.StartIt();
                    fm.ShowDialog();
                    // A failed simulation ends the whole batch through the outer catch, so no CSV
                    // is written for any company.
                    if (rs.Error != null)
                        throw new InvalidOperationException(ja.name + ": " + rs.Error.Message, rs.Error);

                    // The company name goes into the document and into the file name, so two
                    // non-adjacent rows with the same name use the same file name.
                    rdoc.doc.Get<Allgemeines>(UP.Allgemeines).firma = ja.name;
                    (Evdavik.Central.Instance.Get<Evdavik.BasicApp.DocumentHandler>(Program.DocumentHandlerKey) as StratNav.IO.DocumentHandler).FileSaveAs(ja.name + Program.DefaultExtension);

                    // fs wraps the current document's findings, so its period count reflects the
                    // run just finished; maxyears tracks the longest company for the CSV header.
                    var res = new double[fs.Content.MaxPeriods][];
                    maxyears = Math.Max(maxyears, fs.Content.MaxPeriods);
                    var rf = new Risikokennzahlen(unt);
                    // Every period gets a row, so no entry of res stays null. The CSV writer
                    // skips null rows, which would shorten that line compared with the header.
                    for (int ye = 0; ye < fs.Content.MaxPeriods; ye++)
                    {
                        // Alternative 1 matches the index used by Result and Wahrscheinlichkeit.
                        rf.year = ye; rf.alternative = 1;
                        // The last value, equity coverage, is computed only for periods that have
                        // a plan; the other periods get NaN.
                        res[ye] = new double[]{
                            Result(ye,"Finanzrating"),
                            Result(ye,"FinanzratingPDVor"),
                            Wahrscheinlichkeit(ye,"Ueberschuldung"),
                            Wahrscheinlichkeit(ye,"Insolvenz"),
                            Wahrscheinlichkeit(ye,"Illiquiditaet"),
                            Wahrscheinlichkeit(ye,"Ueberschuldung2"),
                            Wahrscheinlichkeit(ye,"Insolvenz2"),
                            Wahrscheinlichkeit(ye,"Illiquiditaet2"),
                            Result(ye,"EbitMarge"),
                            rf.RAC(0.95), rf.RORACE(0.95),
                            rdoc.planparameter.maxkreditrahmen,
                            (ye < rdoc.planungen.Length) ? rf.Eigenkapitaldeckung(.95) : double.NaN
                        };
                    }
                    oridx.Add(ja.name, res);
                }
                // FileMode.Create overwrites overview.csv in the working directory, once, after
                // every company has been processed.
                var fi = new System.IO.FileStream("overview.csv", System.IO.FileMode.Create);
                var sw = new System.IO.StreamWriter(fi);
                oridx.Dump(sw, maxyears);
                sw.Flush();
                fi.Close();
                fm.Close();
                MessageBox.Show("Fertig");
            }
            catch (Exception ex)
            {
                // Any exception, including a failed simulation, ends the batch here.
                Evdavik.Services._CentralServices.ErrorHandler(Evdavik.Central.Instance).ReportError(ex);
            }
        }

        /// <summary>
        /// Returns the rows collected so far. The list is empty on cancel, on a table with too few
        /// columns, or when Excel is missing.
        /// </summary>
        private List<ImportedJA> ImportExcelBatch(Jahresabschluesse ist)
        {
            var ret = new List<ImportedJA>();
            try
            {
                Evdavik.ExcImport.SelectExcelTable luw = new Evdavik.ExcImport.SelectExcelTable();
                var jaConfig = Evdavik.Services._AggrServicesExtension.JAConfig(Evdavik.Services._CentralServices.Catalog(Evdavik.Central.Instance));
                // The expected column order follows this list: profit-and-loss lines first, then
                // balance-sheet lines.
                List<teldarel.data.JAConfig.ReportLine> relist = new List<teldarel.data.JAConfig.ReportLine>();
                relist.AddRange(((teldarel.MJPlanung.JAConfigN)jaConfig).Reports["GuV"].lines);
                relist.AddRange(((teldarel.MJPlanung.JAConfigN)jaConfig).Reports["Bilanz"].lines);

                // This is the range first offered in the dialog; the error cell is computed from
                // whatever range the user ends up with.
                luw.Range.Text = string.Format("A1:DP15");
                if (luw.ShowDialog().Equals(DialogResult.OK))
                {
                    object[,] table2 = luw.ImportedTable();
                    // Three columns beyond the report lines are required; the payout ratio and
                    // growth are read from indices relist.Count+1 and relist.Count+2.
                    if (table2.GetLength(1) >= relist.Count + 3)
                    {
                        // A non-numeric column 1 in the first row is treated as a header row and
                        // skipped.
                        for (int row = Versioned.IsNumeric(table2[0, 1]) ? 0 : 1; row < table2.GetLength(0); row++)
                        {
                            try
                            {
                                Jahresabschluss ja = ist.CreateJahresabschluss();
                                    if (table2[row, 1] != null)
                                    {
                                        if (Versioned.IsNumeric(table2[row, 1]))
                                        {
                                            try
                                            {
                                                // A numeric cell is read as an OLE Automation date
                                                // serial; a conversion failure is swallowed and
                                                // leaves Stichtag unchanged.
                                                ja.Stichtag = DateTime.FromOADate(Conversions.ToDouble(table2[row, 1]));
                                            }
                                            catch (Exception)
                                            {
                                            }
                                        }
                                        else if (table2[row, 1].ToString().Contains("."))
                                        {
                                            // Text keeps only what starts two characters before
                                            // the first dot, e.g. "Stand dd.mm.yyyy" becomes
                                            // "dd.mm.yyyy". Math.Max covers a dot in the first two
                                            // positions.
                                            string txt1 = Conversions.ToString(table2[row, 1]).Substring(Math.Max(0, Conversions.ToString(table2[row, 1]).IndexOf(".") - 2));
                                            ja.Stichtag = Conversions.ToDate(txt1);
                                        }
                                    }
                                var imp = new ImportJahresabschluss2Transponiert(ja, table2, row, relist);
                                // A positive result is the column offset of the first bad cell;
                                // zero or less means the row converted.
                                int res = imp.Convert();
                                if (res > 0)
                                {
                                    var pt = new Point();
                                    string[] range = luw.Range.Text.Split(':');
                                    string range_start = range[0];
                                    string range_end = range[1];
                                    // The range start is the sheet origin, e.g. "A1" gives point
                                    // (0,1), and the offset and row index are added to it to
                                    // locate the failing cell.
                                    var strToPoint = SplitRange(range_start);
                                    SplitRange(range_end);
                                    // Rows map to Y and offsets map to X, matching the transposed
                                    // layout in which each company occupies one row.
                                    pt.X = strToPoint.X + res;
                                    pt.Y = strToPoint.Y + row;
                                    string sign = PointToStr(pt);
                                    MessageBox.Show(
                                        string.Format("Es ist im Bereich {0} in Zelle {1} Kein oder ein ungültiger Inhalt gefunden worden. " +
                                                      "Bitte überprüfen Sie Ihre Excell-Datei und Starten Sie dann den Import erneut.", luw.Range.Text, sign),
                                        "Fehler!", MessageBoxButtons.OK, MessageBoxIcon.Hand);

                                    // Import stops at the first bad row, but rows already added
                                    // are still returned and processed.
                                    break;
                                }
                                else
                                {
                                    // Payout ratio and growth come from the two columns after the
                                    // report lines.
                                    ret.Add(new ImportedJA()
                                    {
                                        ja = ja,
                                        name = imp.Name,
                                        aq = Conversions.ToDouble(table2[row, relist.Count + 1]),
                                        wachstum = Conversions.ToDouble(table2[row, relist.Count + 2])
                                    });
                                }
                            }
                            catch(Exception ex)
                            {
                                // An exception in a row is reported and also ends the loop,
                                // keeping the earlier rows.
                                Evdavik.Services._CentralServices.ErrorHandler(Evdavik.Central.Instance).ReportError(ex);
                                break;
                            }
                        }
                    }
                    else
                        MessageBox.Show(Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)["ExcelImport.Error1"], Program.AppName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }

            }
            catch (Evdavik.ExcImport.SelectExcelWorkbook.ExcelNotFoundException)
            {
                MessageBox.Show("Microsoft Excel wurde auf diesem System nicht gefunden", Program.AppName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            catch (Exception ex2)
            {
                Evdavik.Services._CentralServices.ErrorHandler(Evdavik.Central.Instance).ReportError(ex2);
            }
            return ret;
        }

        /// <summary>
        /// Skaliert einen Posten so, dass sein Verhältnis zum Umsatz dem
        /// des Referenzjahres entspricht.
        /// </summary>
        /// <param name="uu">Verhältnis neuer Umsatz zu Referenzumsatz</param>
        /// <param name="item">Schlüssel des Postens</param>
        /// <param name="jahr">Anzupassender Jahresabschluss</param>
        /// <param name="ref">Referenz-Jahresabschluss</param>
        protected void KeepQuote(double uu, string item, Jahresabschluss jahr, Jahresabschluss @ref)
        {
            // The factor is target divided by current, with target = ref[item]*uu, so the item
            // ends at the reference ratio to revenue. For example, 40 on revenue 100 with new
            // revenue 110 gives uu 1.1, and a current 40 gets factor 44/40. A zero item is left
            // alone, which avoids dividing by zero.
            var s1 = jahr[item];
            if (s1 != 0) jahr.GrowItem(item, @ref[item]* uu / s1,2);
        }

        protected void KeepQuote(Jahresabschluss jahr, Jahresabschluss @ref, double umsatz)
        {
            // Without positive reference revenue, no item is scaled.
            var refu = @ref["umsatz"];
            if (refu > 0)
            {
                var uu = umsatz / refu;
                KeepQuote(uu, "materialaufwand", jahr, @ref);
                KeepQuote(uu, "personalaufwand", jahr, @ref);
                KeepQuote(uu, "sonstigeraufwand", jahr, @ref);
                KeepQuote(uu, "vorratsvermoegen", jahr, @ref);
                KeepQuote(uu, "forderungen", jahr, @ref);
                // Receivables from shareholders are copied unscaled, and only when the template
                // defines that item.
                if (jahr.Template.GetTemplate("ForderungenGegenGesellschafter") != null)
                    jahr["ForderungenGegenGesellschafter"] = @ref["ForderungenGegenGesellschafter"];
                KeepQuote(uu, "verbindlichkeitenLuL", jahr, @ref);
            }
            var bk = jahr["verbindlichkeitenBanken"];
            // Negative bank liabilities move into cash, rounded toward zero to cents: -12.345
            // becomes -12.34, so cash rises by 12.34.
            if (bk < 0)
            {
                jahr["liquideMittel"] -= Math.Ceiling(bk * 100) / 100;
            }
        }

        protected string PointToStr(Point pt)
        {
            StringBuilder sign = new StringBuilder();
            // X is a zero-based column. Up to 25 it gives one letter plus the row: X=3, Y=2 gives
            // "D2". Above that it gives two letters: X=30 gives 'A' (30/26+64) and 'E' (30%26+65).
            bool neg1 = pt.X <= 25;
            if (neg1)
            {
                sign.Append(Convert.ToChar((int)((byte)(pt.X + 65))));
                sign.Append(pt.Y);
            }
            else
            {
                sign.Append(Convert.ToChar(pt.X / 26 + 64));
                sign.Append(Convert.ToChar((int)((byte)(pt.X % 26) + 65)));
            }
            return sign.ToString();
        }

        protected double Quantil(int year, string key, double niveau)
        {
            // Reads the summary for key, period and alternative 1, and gives NaN when the
            // simulation produced no entry.
            Evdavik.DropZone.Summary rv = Evdavik.Services._AggrServicesExtension.Findings(rdoc.doc).Result[key, year, 1];
            return ((rv == null) ? double.NaN : rv.Quantilwert(niveau));
        }

        protected double Result(int year, string key)
        {
            // Returns the summary's mean (mw), or NaN when there is no summary.
            Evdavik.DropZone.Summary rv = Evdavik.Services._AggrServicesExtension.Findings(rdoc.doc).Result[key, year, 1];
            return (rv == null) ? double.NaN : rv.mw;
        }

        protected Point SplitRange(string range)
        {
            // The range is split at the first digit, e.g. "DP15" gives letters "DP" and digits
            // "15", hence point (119,15).
            string str1 = string.Empty;
            string str2 = string.Empty;
            var pt = new Point();
            for (int i = 0; i < range.Length; i++)
            {
                // The loop stops at the first digit. A range with no digits leaves both parts
                // empty and gives an empty point.
                if (char.IsNumber(range[i]))
                {
                    str1 = range.Substring(0, i);
                    str2 = range.Substring(i);
                    break;
                }
            }
            // Both parts must be non-empty, so "15" alone yields point (0,0).
            if (!string.IsNullOrEmpty(str1) & !string.IsNullOrEmpty(str2))
                pt = new Point(StrToInt(str1.ToUpper()), int.Parse(str2));
            return pt;
        }

        protected int StrToInt(string input)
        {
            int ret=0;
            if (!string.IsNullOrEmpty(input))
            {
                // Zero-based column from the last one or two uppercase letters: "A" 0, "Z" 25,
                // "AA" 26, "DP" 15+26*4 = 119. SplitRange upper-cases the input first.
                ret = (int)input[input.Length - 1] - 65;
                if (input.Length > 1)
                    ret += 26 * (input[input.Length - 2] - 65 + 1);
            }
            return ret;
        }

        protected double Wahrscheinlichkeit(int year, string key)
        {
            // Probability from the likeliness table for alternative 1, or NaN when there is no
            // entry.
            Likeliness rv = Evdavik.Services._AggrServicesExtension.Findings(rdoc.doc).Likeliness[key, year, 1];
            return (rv == null) ? double.NaN : rv.Probability;
        }

        /// <summary>
        /// Collects one row per company and writes them as semicolon-separated text under a
        /// two-line header.
        /// </summary>
        public class OverallResults
        {
            private readonly List<OneResult> results;
            public string[] items { get; set; }
            public OverallResults()
            {
                results = new List<OverallResults.OneResult>();
            }

            public void Add(string name, double[][] values)
            {
                results.Add(new OneResult(name, values));
            }

            public void Dump(TextWriter stream, int years)
            {
                for (int i = 0; i < years; i++)
                {
                    // The leading semicolon keeps the first column free for the company name, and
                    // the labels repeat once per year.
                    stream.Write(";" + string.Join(";", items));
                }
                stream.WriteLine();
                for (int i = 0; i < years; i++)
                {
                    // The second header line puts the period index under each label, e.g. 0
                    // thirteen times, then 1 thirteen times.
                    for (int j = 0; j < items.Length; j++)
                        stream.Write(";" + i.ToString());
                }
                stream.WriteLine();
                // Rows are written in the order added; a company with fewer periods than years
                // gives a shorter row.
                foreach (var r in results)
                    stream.WriteLine(r.ToString());
            }

            private class OneResult
            {
                public string name { get; }
                public double[][] values { get; }
                public OneResult(string name, double[][] values)
                {
                    this.name = name;
                    this.values = values;
                }

                public override string ToString()
                {
                    // The name comes first, then every period's values flattened in period order
                    // to match the header blocks.
                    return string.Join(";", values.SelectMany(x => x ?? Enumerable.Empty<double>()).Select(y => y.ToString()).Prepend(name));
                }
            }
        }
    }
}
