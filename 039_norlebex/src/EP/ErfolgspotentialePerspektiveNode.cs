/*
 * Edit node for one perspective of the questionnaire. Besides the rows built by recalcChartRows,
 * it adds a row for every question of the other perspectives in the same number group. Each row
 * has a clickable answer graph and a clickable weighting text that write into the document's EP
 * object and rebuild the node. The intro text comes from the "EP.RootText" template and is
 * replaced by the checklist's perspective text when the catalogue has one.
 */
using teldarel.data;
using teldarel.data.erfolgspotentiale;
using teldarel.data.erfolgspotentiale.definition;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Render;
using System;
using System.Windows.Forms;
using System.Drawing;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using MRend = Evdavik.Render;
using Perspektive = teldarel.data.erfolgspotentiale.definition.Perspektive;
using Evdavik.Services;
using TableRow = norlebex.EP.Edit.TableRow;
using TableCell = norlebex.EP.Edit.TableCell;

namespace norlebex.EP
{
    public class ErfolgspotentialePerspektiveNode: EPNodeEdit
    {
        Perspektive perspektive;
        public ErfolgspotentialePerspektiveNode(Quickcheck definition, Perspektive perspektive) : base()
        {
            this.definition = definition;
            this.perspektive = perspektive;
            roottextcontrol = new Evdavik.Controls.TextLabel();
            roottextcontrol.Multiline = true;
            roottextcontrol.BackColor = System.Drawing.Color.AliceBlue;

            // A missing or unreadable template is ignored, and the label then keeps no text.
            try
            {
                var n = Central.Instance.LoadTemplate("EP.RootText", "RootNodeEP.rtf");
                roottextcontrol.FormatedText = n;
            }
            catch
            { }
            formpanel.Controls.Add(roottextcontrol);
            roottextcontrol.Location = new System.Drawing.Point(0, 0);
            // Key presses in the label go to the form's handler with the label as sender.
            roottextcontrol.KeyDown += (s, e) => Form_KeyDown(roottextcontrol, e);

            Text = perspektive.bezeichnung;
        }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            var content = Central.Instance.Catalog().Get<norlebex.EP.ErfolgspotentialeChecklist>("eperpscktxt");
            // When the catalogue holds the checklist, its text for this perspective replaces the
            // template text.
            if (content != null) roottextcontrol.FormatedText = content.PerspektivenText(perspektive);

            recalcChartRows();
            // Perspectives fall into two groups by nr / 10: up to 5, or above 5. For example, "42"
            // gives 4 (first group) and "61" gives 6 (second). Questions of the other perspectives
            // in the same group are appended, and this perspective itself is skipped. int.Parse
            // throws on a non-numeric nr.
            foreach (var s in definition.perspektiven)
                 if (s.Equals(perspektive)) { }
                else if (((int.Parse(s.nr) / 10) > 5 && (int.Parse(perspektive.nr) / 10) > 5) || ((int.Parse(s.nr) / 10) <=5 && (int.Parse(perspektive.nr) / 10) <=5))
                    foreach (var frage in s.fragen)
                    {
                        // Each added row gets three cells in a fixed order (title, answer graph,
                        // weighting text); the cells[2] handler below relies on that order.
                        TableRow tr = chartcontrol.Chart.AddRow();
                        tr.AddCell(new TableCell(tr)
                        {
                            align = ContentAlignment.MiddleLeft,
                            Content = new MRend.PlainText { Text = frage.titel, Font = this.Font, TextColor = Color.Black,  }
                        });

                        // The click position x is split into five option slots: x = 0.45 gives
                        // (int)2.25 = 2. Negative clicks and slots beyond the question's option
                        // count are ignored.
                        tr.AddCell(new TableCell(tr)
                        {
                            align = ContentAlignment.MiddleLeft,
                            Content = PrintableDiagramRenderInfo.Create(
                                probegraph(doc.Get<Erfolgspotential>(UP.EP).get_antwort(frage.nr))
                                ),
                            // A click on a mark of the graph picks that option.
                            Click = x => { if (x >= 0 && (int)(x * 5) < frage.options.Length) { doc.Get<Erfolgspotential>(UP.EP).set_antwort(frage.nr, (int)(x * 5)); OnSetDocument(); } }
                        });

                        // For weighting 0 or 1, the current answer's label follows the second
                        // weighting word; for any other weighting it follows the third.
                        if (doc.Get<Erfolgspotential>(UP.EP).get_wichtung(frage.nr) == 0)

                            tr.AddCell(new TableCell(tr){align=ContentAlignment.MiddleLeft,
                                                         Content=new MRend.PlainText{ Text="  ○  "+ Central.Instance.Translator()["EP.Wichtung0"] + ",  " +
                                                                                                    Central.Instance.Translator()["EP.Wichtung1"] +":  " + 
                                                                                                    Central.Instance.Translator()["EP.Antwort" + 
                                                                                                    doc.Get<Erfolgspotential>(UP.EP).get_antwort(frage.nr)] +",   " +
                                                                                                    Central.Instance.Translator()["EP.Wichtung2"], Font = this.Font, TextColor = Color.Black }
                            });
                        else if (doc.Get<Erfolgspotential>(UP.EP).get_wichtung(frage.nr) == 1)
                            tr.AddCell(new TableCell(tr)
                            {
                                align=ContentAlignment.MiddleLeft,
                                Content=new MRend.PlainText { Text = "  ○  " + Central.Instance.Translator()["EP.Wichtung0"] + ",  " +
                                                                                Central.Instance.Translator()["EP.Wichtung1"]+ ":  " +
                                                                                Central.Instance.Translator()["EP.Antwort" + doc.Get<Erfolgspotential>(UP.EP).get_antwort(frage.nr)]+ ",   " +
                                                                                Central.Instance.Translator()["EP.Wichtung2"] , TextColor = Color.Black },
                            });
                        else
                            tr.AddCell(new TableCell(tr)
                            {
                                align=ContentAlignment.MiddleLeft,
                                Content=new MRend.PlainText { Text = "  ○  " + Central.Instance.Translator()["EP.Wichtung0"] + ",  " + 
                                                                                Central.Instance.Translator()["EP.Wichtung1"]+ ",   " +
                                                                                Central.Instance.Translator()["EP.Wichtung2"]+":  " +
                                                                                Central.Instance.Translator()["EP.Antwort" + doc.Get<Erfolgspotential>(UP.EP).get_antwort(frage.nr)], TextColor = Color.Black }
                            });
                        // A click on the weighting takes the next one (0, 1, 2, 0, ...).
                        ((TableCell)tr.cells[2]).Click = x => { doc.Get<Erfolgspotential>(UP.EP).set_wichtung(frage.nr, (doc.Get<Erfolgspotential>(UP.EP).get_wichtung(frage.nr) + 1) % 3); OnSetDocument(); };
                        tr.AutoSubBorder = 1;
                    }
            // Once the extra rows exist, the chart gets tighter padding and no grid lines, then
            // base setup and control initialisation run on the finished chart.
            chartcontrol.Chart.cellpadding = 3;
            chartcontrol.ShowGridLines = false;
            base.OnSetDocument();
            InitializeControls();
        }
    }
}
