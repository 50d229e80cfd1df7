/*
 * Tries every combination of valuation parameters on the current document and lists the company
 * value of each combination in a sortable grid. Run sets the document's UWParameter values one
 * combination at a time. For each combination it collects one OutcomeGroup and records the
 * combination in that group's attributes, then puts the original parameters back. The button
 * handler turns the groups that carry those attributes into ResultLine rows and binds them to the
 * grid. Header clicks re-sort these rows with two direction-aware comparers, and fields keep the
 * last clicked column and direction.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
// using norlebex.UProfil.Data;
using Investigator;
// using FlowLayoutDoc;
// using Elements.Table;
using Evdavik.Aggr;
using Evdavik.Documents;
using System.Globalization;
// using norlebex.UWert.Render;
using Evdavik;
using Evdavik.Services;
using System.ComponentModel;
using System.Linq;

namespace norlebex.UWert.Reports
{
    public partial class UWAllResultsControl : UserControl
    {
        /// <summary>
        /// Holds the rows of the last calculation in the order Run produced them. Every
        /// header-click sort starts from this list, and it stays null until the button has been
        /// used once.
        /// </summary>
        private BindingList<ResultLine> list;

        public UWAllResultsControl()
        {
            InitializeComponent();
            // Shows an ascending glyph on the first column before any sort has run. oldColumn is
            // still null at that point, so the first header click on any column sorts ascending.
            dataGridView1.Columns[0].HeaderCell.SortGlyphDirection = System.Windows.Forms.SortOrder.Ascending;
        }
        /// <summary>
        /// Returns null when the document has no simulation. Otherwise the result holds, per
        /// alternative, a Variationskoeffizient group, a WACC-list group for the unchanged
        /// parameters, and one group per parameter combination tried.
        /// </summary>
        public SavedUWResults Run()
        {
            // Every group is computed from this wrapper of the current document, and the loops
            // below change its UWParameter.
            UWDocument doc = new UWDocument(Central.Instance.CurrentDocumentInformation().Document);
            if (doc.Sim == null)
                return null;

            SavedUWResults saved = new SavedUWResults();
            // Alternatives run from 0 to MaxAlternatives - 1; with MaxAlternatives 0 the returned
            // result holds no groups.
            for (int alternative = 0; alternative < doc.Sim.MaxAlternatives; alternative++)
            {

                OutcomeGroup ocg = new OutcomeGroup() { context = "Variationskoeffizient", alternative = alternative };
                saved.groups.Add(ocg);
                // One formula object per alternative is shared by all eight report definitions
                // below.
                var fvk = new FormulasVariationskoeffizient(doc, alternative);
                List<OutcomeReportDefinition> defs = new List<OutcomeReportDefinition>()
            {
                new OutcomeReport1(doc, fvk),
                new OutcomeReport1b(doc, fvk),
                new OutcomeReportMarktparameter(doc, fvk),
                new OutcomeReportBewertungsparameter(doc, fvk),
                new OutcomeReportPlanungsstruktur(doc, fvk),
                new OutcomeReport4(doc, fvk),
                new OutcomeReportVK5(doc, fvk),
                new OutcomeReportPlausibilitaet(doc, fvk)
            };
                GenerateResults.FillGroup(ocg, defs);
                // defs is emptied so the eight definitions above are no longer in it when it is
                // passed to CreateWACCList and FillGroup.
                defs.Clear();

                // This group is built with the document's parameters as they were on entry, before
                // the loops change them, and the attributes set further down are not added to it
                // here.
                ocg = GenerateResults.CreateWACCList(doc, alternative, defs);
                saved.groups.Add(ocg);
                GenerateResults.FillGroup(ocg, defs);

                // Remembers nine parameters so the finally block can put them back; Niveau and
                // Diversifikationsfaktor are saved and restored even though the loops do not set
                // them.
                var risikobezug = doc.UWParameter.risikobezug;
                var ergebnisbezug = doc.UWParameter.ergebnisbezug;
                var risikomass = doc.UWParameter.Risikomass;
                var blockweise = doc.UWParameter.blockweise;
                var niveau = doc.UWParameter.Niveau;
                var diverisfikationsfaktor = doc.UWParameter.Diversifikationsfaktor;
                var waccTyp = doc.UWParameter.WACCTyp;
                var pdanpassen = doc.UWParameter.PDAnpassen;
                var pensionskosten = doc.UWParameter.usepensionskosten;

                try
                {
                    // The same four names serve for both ergebnisbezug and risikobezug, giving 16
                    // ordered pairs, including pairs where both names are equal.
                    var columns = new string[] { "EBIT", "ErgebnisVorSteuer", "freecashflow", "Jahresueberschuss" };

                    // Each nested level multiplies the group count. For example, with three risk
                    // measures left after skipping F, two values in each of PDAnpassen and
                    // WACCTyp, and two in boolvalues, one alternative yields 16 × 3 × 2 × 2 × 2 ×
                    // 2 = 768 groups.
                    foreach (var ergebnisbezugItem in columns)
                    {
                        doc.UWParameter.ergebnisbezug = ergebnisbezugItem;
                        foreach (var risikobezugItem in columns)
                        {
                            doc.UWParameter.risikobezug = risikobezugItem;
                            foreach (RisikomassTyp risikomassItem in Enum.GetValues(typeof(RisikomassTyp)))
                            {
                                // F is left out of the risk measures, and every other
                                // RisikomassTyp value is tried.
                                if (risikomassItem == RisikomassTyp.F)
                                    continue;
                                doc.UWParameter.Risikomass = risikomassItem;
                                foreach (var pdAnpassenItem in Enum.GetValues(typeof(PDAnpassen)))
                                {
                                    doc.UWParameter.PDAnpassen = (PDAnpassen)pdAnpassenItem;
                                    foreach (WACCTyp waccTypItem in Enum.GetValues(typeof(WACCTyp)))
                                    {
                                        doc.UWParameter.WACCTyp = waccTypItem;
                                        foreach (bool pensionskostenItem in GenerateResults.boolvalues)
                                        {
                                            doc.UWParameter.usepensionskosten = pensionskostenItem;
                                            foreach (var blockweiseItem in GenerateResults.boolvalues)
                                            {
                                                doc.UWParameter.blockweise = blockweiseItem;
                                                // A failure in one combination is swallowed so the
                                                // loops go on with the next one. If the failure
                                                // happens in FillGroup, the group is already in
                                                // saved with its attributes set.
                                                try
                                                {
                                                    defs.Clear();
                                                    ocg = GenerateResults.CreateWACCList(doc, alternative, defs);
                                                    saved.groups.Add(ocg);
                                                    // These keys must match exactly the ones
                                                    // button1_Click reads. The values are ToString
                                                    // forms, so the grid shows enum names and True or
                                                    // False.
                                                    ocg.attributes["risikomass"] = risikomassItem.ToString();
                                                    ocg.attributes["PDAnpassen"] = pdAnpassenItem.ToString();
                                                    ocg.attributes["WaccTyp"] = waccTypItem.ToString();
                                                    ocg.attributes["blockwise"] = blockweiseItem.ToString();
                                                    ocg.attributes["usepensionskosten"] = pensionskostenItem.ToString();
                                                    ocg.attributes["ergebnisbezug"] = ergebnisbezugItem;
                                                    ocg.attributes["risikobezug"] = risikobezugItem;
                                                    GenerateResults.FillGroup(ocg, defs);

                                                }
                                                catch (Exception)
                                                {
                                                }

                                            }
                                        }

                                    }
                                }
                            }
                        }
                    }
                }
                finally
                {
                    // This runs even when a loop throws, so the document leaves Run with the
                    // parameters it had on entry.
                    doc.UWParameter.risikobezug = risikobezug;
                    doc.UWParameter.ergebnisbezug = ergebnisbezug;
                    doc.UWParameter.Risikomass = risikomass;
                    doc.UWParameter.blockweise = blockweise;
                    doc.UWParameter.Niveau = niveau;
                    doc.UWParameter.Diversifikationsfaktor = diverisfikationsfaktor;
                    doc.UWParameter.WACCTyp = waccTyp;
                    doc.UWParameter.PDAnpassen = pdanpassen;
                    doc.UWParameter.usepensionskosten = pensionskosten;
                }
            }
            return saved;
        }

        private void button1_Click(object sender, EventArgs e)
        {
            try
            {
                SavedUWResults saved = Run();
                if (saved != null)
                {

                    // A fresh list replaces the rows of the previous calculation, so later sorts
                    // use only this run's rows.
                    list = new BindingList<ResultLine>();
                    foreach (var group in saved.groups)
                    {
                        // Groups without a WaccTyp attribute produce no row; in Run, these
                        // attributes are set inside the combination loop.
                        if (!group.attributes.ContainsKey("WaccTyp"))
                            continue;

                        // Unternehmenswert starts as NaN and stays NaN when the group has no
                        // FunSzB entry or that entry's value is empty or NaN.
                        var line = new ResultLine()
                        {
                            WACCTyp = group.attributes["WaccTyp"],
                            PDAnpassen = group.attributes["PDAnpassen"],
                            Risikomass = group.attributes["risikomass"],
                            usepensionskosten = group.attributes["usepensionskosten"],
                            Risikobezug = group.attributes["risikobezug"],
                            blockwise = group.attributes["blockwise"],
                            Ergebnisbezug = group.attributes["ergebnisbezug"],
                            Unternehmenswert = double.NaN,
                        };

                        var item = group.list.FirstOrDefault(x => x.id == "FunSzB");
                        // The value is checked both as text and as a double because its type is
                        // not fixed here. For example, the text "1234.5" passes and is parsed to
                        // 1234.5, which the grid's N2 format shows with two decimals.
                        if (item != null && !string.IsNullOrEmpty(item.value.ToString()) && item.value.ToString() != "NaN" && !item.value.Equals(double.NaN))
                        {
                            // Text that is not an invariant-culture number throws here; the catch
                            // below reports it, and the grid is not rebound.
                            line.Unternehmenswert = double.Parse(item.value.ToString(), NumberFormatInfo.InvariantInfo);
                        }
                        list.Add(line);
                    }
                    // Binding the list directly replaces bindingSource1 as the grid's source, and
                    // the columns still find their values through their DataPropertyName.
                    dataGridView1.DataSource = list;
                }
            }
            catch (Exception ex)
            {
                // Any exception that escapes Run or the row building goes to the application's
                // error handler.
                Central.Instance.ErrorHandler().ReportError(ex);
            }
        }

        private void bindingSource1_CurrentChanged(object sender, EventArgs e)
        {

        }

        private void dataGridView1_SortCompare(object sender, DataGridViewSortCompareEventArgs e)
        {
            // Compares the cells' text forms culture-sensitively and case-sensitively, so numbers
            // would order as text, with "10" before "9".
            e.SortResult = string.Compare(e.CellValue1.ToString(), e.CellValue2.ToString());
        }

        /// <summary>
        /// Orders strings ignoring case and negates the result for descending order; for example,
        /// Compare("ebit", "EBIT") is 0 in either direction.
        /// </summary>
        public class MyComparer : IComparer<string>
        {
            private readonly ListSortDirection direction;

            public MyComparer(ListSortDirection direction)
            {
                this.direction = direction;
            }

            public int Compare(string x, string y)
            {
                var result = string.Compare(x, y, true);
                if (direction != ListSortDirection.Ascending)
                {
                    return -result;
                }

                return result;
            }
        }

        /// <summary>
        /// Treats NaN as larger than any number, so NaN rows go last when ascending and first when
        /// descending. For example, Compare(NaN, 5) is 1 ascending and -1 descending, and two NaNs
        /// give 0 either way.
        /// </summary>
        public class MyDComparer : IComparer<double>
        {
            private readonly ListSortDirection direction;

            public MyDComparer(ListSortDirection direction)
            {
                this.direction = direction;
            }

            public int Compare(double x, double y)
            {
                int retVal = 0;
                if (double.IsNaN(x))
                {
                    if (double.IsNaN(y))
                        return 0;
                    else
                        retVal = 1;
                }
                else if (double.IsNaN(y))
                    retVal = -1;
                else
                    retVal = x < y ? -1 : x == y ? 0 : 1;

                if (direction != ListSortDirection.Ascending)
                {
                    return -retVal;
                }

                return retVal;
            }
        }

        /// <summary>
        /// Holds the last header clicked and the direction applied to it; together they decide
        /// whether the next click on the same header reverses the order.
        /// </summary>
        DataGridViewColumn oldColumn;
        private ListSortDirection direction;

        private void dataGridView1_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Clicks before the first calculation do nothing, since there are no rows to order.
            if (list == null)
                return;
            var newColumn = dataGridView1.Columns[e.ColumnIndex];
            if(oldColumn != null)
            {
                // A second click on a column sorted ascending turns it descending. A click on
                // another column, or on the same column while it is descending, sorts ascending
                // and clears the old header's glyph, which is set again below when it is the same
                // column.
                if (oldColumn == newColumn && direction == ListSortDirection.Ascending)
                {
                    direction = ListSortDirection.Descending;
                }
                else
                {
                    direction = ListSortDirection.Ascending;
                    oldColumn.HeaderCell.SortGlyphDirection = System.Windows.Forms.SortOrder.None;
                }
            }
            else
            {
                direction = ListSortDirection.Ascending;
            }

            // Each case sorts the original list rather than the grid's current order, then binds a
            // new list of the same row objects. OrderBy is stable, so rows with equal keys keep
            // the order Run produced, and each of the eight grid columns has a case here.
            switch (newColumn.DataPropertyName)
            {
                case "Unternehmenswert":
                    dataGridView1.DataSource = list.OrderBy(x => x.Unternehmenswert, new MyDComparer(direction)).ToList();
                    break;
                case "WACCTyp":
                    dataGridView1.DataSource = list.OrderBy(x => x.WACCTyp, new MyComparer(direction)).ToList();
                    break;
                case "PDAnpassen":
                    dataGridView1.DataSource = list.OrderBy(x => x.PDAnpassen, new MyComparer(direction)).ToList();
                    break;
                case "Risikomass":
                    dataGridView1.DataSource = list.OrderBy(x => x.Risikomass, new MyComparer(direction)).ToList();
                    break;
                case "Ergebnisbezug":
                    dataGridView1.DataSource = list.OrderBy(x => x.Ergebnisbezug, new MyComparer(direction)).ToList();
                    break;
                case "Risikobezug":
                    dataGridView1.DataSource = list.OrderBy(x => x.Risikobezug, new MyComparer(direction)).ToList();
                    break;
                case "blockwise":
                    dataGridView1.DataSource = list.OrderBy(x => x.blockwise, new MyComparer(direction)).ToList();
                    break;
                case "usepensionskosten":
                    dataGridView1.DataSource = list.OrderBy(x => x.usepensionskosten, new MyComparer(direction)).ToList();
                    break;

            }
            oldColumn = newColumn;
            // The glyph follows the direction just applied, so the header matches the order now in
            // the grid.
            newColumn.HeaderCell.SortGlyphDirection = direction == ListSortDirection.Ascending ? System.Windows.Forms.SortOrder.Ascending : System.Windows.Forms.SortOrder.Descending;

        }
    }
}
