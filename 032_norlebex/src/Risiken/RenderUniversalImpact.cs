/*
 * Builds a single-period impact table. OnDocumentChanged takes the plan of the chosen period, runs
 * a single-year rating impact over the configured change positions, and stores rows, target
 * columns and results in m_result. RenderContent derives one column per target value of each valid
 * target position. It writes one row per change position with the changed value and the target.
 * After a spanning header, it repeats those positions as differences from the plan value.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;

using Evdavik;
using Evdavik.Algebra;
using Evdavik.Nodes;
using Evdavik.Elements.Table;
//using Evdavik.Support;
using Evdavik.Properties;
using Evdavik.Aggr;
//using Evdavik.Survey;
//using Evdavik.RenderBasic;
using Evdavik.Render;
using Evdavik.Formatting;
using teldarel.data;
//using norlebex_uprofil.data;
using norlebex.Risiken.Zielwert;
using norlebex.Massnahmen;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.Risiken
{
    [ReportAttribute("UniversalImpact", "UniversalImpact")]
    public class RenderUniversalImpact : BaseUniversalImpact
    {
        public RenderUniversalImpact() : base() { }

        /// <summary>
        /// Each valid target position yields one column per entry in its target values, and all of
        /// them share one title. The appended ' &lt; ' or ' &gt; ' follows the violation direction,
        /// More or Less. Period is not set here, and the result columns built in OnDocumentChanged
        /// set no computation period either.
        /// </summary>
        protected override void CreateColumns()
        {
            m_columns.Clear();
            var culture = Evdavik.Services._AggrServicesExtension.Culture(doc.doc);
            foreach (var z in m_data.Zielposition)
            {
                if (!z.IsValid) continue;
                var zw = z.ZielWerte;
                var title = culture.PositionLabel(z.Name, FormatGrading.Coarse);
                if (z.Verletzung == Zielverletzung.More) title += " < ";
                if (z.Verletzung == Zielverletzung.Less) title += " > ";
                if (zw != null)
                    for (int i = 0; i < zw.Length; ++i)
                        m_columns.Add(new ZielwertColumn(title, culture.PositionFormatter(z.Name, FormatGrading.Coarse))
                        {
                            Zielposition = z.Name,
                            Grenzwert = zw[i],
                        });
            }
        }

        /// <summary>
        /// Finds each column's result cell by target position, limit value and period. It prints
        /// the changed value, then a second line with the translated target label and the target
        /// value.
        /// </summary>
        private void ErgLine(IDType<Prop> member)
        {
            var row = table.AddRow();
            var v = m_result.R((string)member);
            row.AddCell(v.Label).align = ContentAlignment.MiddleLeft;
            var format = v.FormatString;
            for (int col = 0; col < m_columns.Count; ++col)
                if (m_columns[col] is ZielwertColumn z)
                {
                    var c = m_result.C(z.Zielposition, z.Grenzwert, z.Period);
                    var cell = m_result[v, c];
                    var tr = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
                    row.AddCell(v.FormatString.Format(cell.Änderungswert) + "\r\n " + tr["Uniimpact.Ziel"] + ":" + format.Format(cell.Zielwert));
                }
        }

        private void ErgLineDiff(IDType<Prop> member)
        {
            var row = table.AddRow();
            var v = m_result.R((string)member);
            row.AddCell(Evdavik.Aggr.DefaultResultLabel.PositionResultLabel(doc.doc).PositionLabel((string)member, FormatGrading.Plot)).align = ContentAlignment.MiddleLeft;
            for (int col = 0; col < m_columns.Count; ++col)
                if (m_columns[col] is ZielwertColumn z)
                {
                    var c = m_result.C(z.Zielposition, z.Grenzwert, z.Period);
                    var cell = m_result[v, c];
                    // OrgValuePerPeriod holds only the selected period's plan value here, so index
                    // 0 is the baseline. For example, a changed value of 120 against a plan of 100
                    // shows 20.
                    row.AddCell(v.FormatString.Format(cell.Änderungswert - v.OrgValuePerPeriod[0]));
                }
        }

        protected override void RenderContent(RenderLayoutArgs r)
        {
            CreateColumns();
            ILocalizeString tr = Evdavik.Services._CentralServices.Translator(Central.Instance);
            table.align = ContentAlignment.MiddleRight;
            table.Columns[0].maxwidth = 300;
            TitleLine();

            var posit = m_data.Aenderungspositionen.Positionen;
            foreach (var aen in posit) ErgLine(aen.MemberName);

            var hline = table.AddRow();
            hline.CopyProperties(TableStyles.Header);
            // The header cell spans the label column plus every target column.
            hline.AddCell(tr["RI.Diff"]).colspan = m_columns.Count + 1;

            foreach (var aen in posit) ErgLineDiff(aen.MemberName);
        }

        protected override void OnDocumentChanged()
        {
            // Skips the computation when there is no document, or when the first target position
            // is missing or invalid.
            if (doc == null || m_data?.Zielposition?.Count == 0 ||
                m_data?.Zielposition?[0]?.IsValid != true) return;
            try
            {
                // An out-of-range period falls back to the first plan instead of failing on the
                // index; period 5 with three plans becomes 0.
                if (m_data.Period >= doc.planungen.Length) m_data.Period = 0;
                var org = doc.planungen[m_data.Period];

                var j = RenderRatingImpact.Ausgleicher(org, m_data.Period, doc.doc);

                var zfac = new ZFactory(10, m_data.Zielposition, 1);
                var sc = new RatingImpact.FunctionFactory(zfac, KorrelatedGrowth.Create(doc.planparameter), j);
                var rimpact = new RatingImpactSingleYear(
                    new ImpactPeriod(m_data.Period, new JAAlternativeManager(org).Alternative, org),
                    zfac, m_data.Period, sc, m_data.Aenderungspositionen);
                rimpact.ProcessAll();
                var culture = Evdavik.Services._AggrServicesExtension.Culture(doc.doc);
                // Rows follow the order of the change positions, so Index is the position's place
                // in that list.
                var Rows = m_data.Aenderungspositionen.Positionen.Select((x, i) => new ImpactResult.Row
                {
                    Index = i,
                    Name = x.MemberName,
                    Label = culture.PositionLabel(x.MemberName, FormatGrading.Coarse),
                    OrgValuePerPeriod = new[] { org[x.MemberName] },
                    FormatString = culture.PositionFormatter(x.MemberName, FormatGrading.Coarse),
                }).ToArray();
                // Builds one result column per position from the factory, each carrying the plan's
                // original value for the 'Aktuell' row.
                var Columns = zfac.Positions.Select((x, i) => new ImpactResult.Column
                {
                    Ziel = x,
                    Index = i,
                    Name = x.Position,
                    Label = culture.PositionLabel(x.Position, FormatGrading.Coarse),
                    OrgValue = org[x.Position],
                    FormatString = culture.PositionFormatter(x.Position, FormatGrading.Coarse)
                }).ToArray();
                // Assigned only after every step has succeeded, so an exception leaves the
                // previous result in place.
                m_result = new ImpactResult(org.bezeichnung, Rows, Columns, rimpact.Results);
            }
            catch (Exception err) { Evdavik.Services._CentralServices.ErrorHandler(Central.Instance).ReportError(err); }
        }
    }
}
