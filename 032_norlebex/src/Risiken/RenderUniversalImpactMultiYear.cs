/*
 * Computes and renders a multi-year impact table. OnDocumentChanged takes the plans from the
 * chosen period onward, optionally capped at MaxPeriods, and applies the modifiers. It then runs a
 * multi-year rating impact over working copies of each period and stores the result. CreateColumns
 * builds one column per result column, repeating every target position for each period, and
 * ErgLine fills one row per change position.
 */
using System;
using System.Collections.Generic;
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
using norlebex.Massnahmen;
using norlebex.Risiken.Zielwert;

namespace norlebex.Risiken
{
    public class RenderUniversalImpactMultiYear : BaseUniversalImpact
    {
        public RenderUniversalImpactMultiYear() : base() { }

        /// <summary>
        /// ComputationPeriod is relative to the start period, so the label comes from plan Period
        /// plus ComputationPeriod; start 2 with column period 1 reads plan 3.
        /// </summary>
        protected override void CreateColumns()
        {
            m_columns.Clear();
            if (m_result == null) return;
            foreach (var x in m_result.Columns)
                m_columns.Add(new ZielwertColumn(x.Label, x.FormatString)
                {
                    Zielposition = x.Ziel.Position,
                    Period = x.ComputationPeriod,
                    PeriodLabel = doc.planungen[m_data.Period + x.ComputationPeriod].bezeichnung,
                    Grenzwert = x.Ziel.Zielwert,
                });
        }

        /// <summary>
        /// Each cell has four lines. Changed value, plan value and difference appear only in
        /// highlighted cells, which are also filled orange. The target line is always present, so
        /// every cell keeps the same line layout.
        /// </summary>
        private void ErgLine(string member)
        {
            var row = table.AddRow();
            var v = m_result.R(member);
            row.AddCell(v.Label).align = ContentAlignment.MiddleLeft;
            var format = v.FormatString;
            for (int col = 0; col < m_columns.Count; ++col)
                if (m_columns[col] is ZielwertColumn z)
                {
                    var c = m_result.C(z.Zielposition, z.Grenzwert, z.Period);
                    var cell = m_result[v, c];
                    var cell0 = row.AddCell(
                        (cell.Highlight ? format.Format(cell.Änderungswert) : string.Empty) + "\r\n" +
                        (cell.Highlight ? "Plan: " + format.Format(v.OrgValuePerPeriod[z.Period]) : string.Empty) + "\r\n" +
                        (cell.Highlight ? "Diff: " + format.Format(cell.Änderungswert - v.OrgValuePerPeriod[z.Period]) : string.Empty) + "\r\n" +
                        "Z:" + c.FormatString.Format(cell.Zielwert));
                    if (cell.Highlight) cell0.brush = Brushes.Orange;
                }
        }

        protected override void RenderContent(RenderLayoutArgs r)
        {
            // Without a result, the table is left empty.
            if (m_result == null) return;
            CreateColumns();
            table.align = ContentAlignment.MiddleRight;
            table.Columns[0].maxwidth = 300;
            TitleLine();

            var posit = m_data.Aenderungspositionen.Positionen;
            foreach (var aen in posit) ErgLine(aen.MemberName);
        }

        protected override void OnDocumentChanged()
        {
            // Returns when there is no document, or when the first target position is missing or
            // invalid, leaving m_result as it was.
            if (doc == null || m_data?.Zielposition?.Count == 0 ||
                m_data?.Zielposition?[0]?.IsValid != true) return;
            try
            {
                if (m_data.Period >= doc.planungen.Length) m_data.Period = 0;
                // Plans before the chosen period are skipped; with MaxPeriods 2 and period 1 of
                // four plans, plans 1 and 2 are used.
                var pl = doc.planungen.Skip(m_data.Period);
                if (m_data.MaxPeriods != null) pl = pl.Take((int)m_data.MaxPeriods);
                var OrgMitMassnahmen = new JAROSequenceAlternativeManager("OrgMitMassnahmen", pl).Sequence;

                // j and the function factory are built from the first period before the modifiers
                // run.
                var j = RenderRatingImpact.Ausgleicher(OrgMitMassnahmen[0], 0, doc.doc);
                var zfac = new ZFactory(10, m_data.Zielposition, 1);

                var sc = new RatingImpact.FunctionFactory(zfac, KorrelatedGrowth.Create(doc.planparameter), j);
                var mods = RenderRatingImpact.ModifierInclAusgleicher(doc.doc);
                // Modifiers are applied after the factories exist but before the working copies
                // below are made, so those copies are taken from the modified sequence.
                mods?.Apply(OrgMitMassnahmen);

                var IPeriods = new JAROSequenceAlternativeManager("Arbeitskopie", OrgMitMassnahmen).Sequence.Zip(
                    OrgMitMassnahmen.Select((x, i) => new { x, i }),
                    (a, o) => new ImpactPeriod(o.i, a, o.x)).ToArray();

                var rimpact = new RatingImpactMultiYear(zfac, m_data.Period, IPeriods,
                    sc, m_data.Kumulative, m_data.Aenderungspositionen);
                rimpact.ProcessAll();
                var culture = Evdavik.Services._AggrServicesExtension.Culture(doc.doc);
                var Rows = m_data.Aenderungspositionen.Positionen.Select((x, i) => new ImpactResult.Row
                {
                    Index = i,
                    Name = x.MemberName,
                    Label = culture.PositionLabel(x.MemberName, FormatGrading.Coarse),
                    OrgValuePerPeriod = OrgMitMassnahmen.Select(y => y[x.MemberName]).ToArray(),
                    FormatString = culture.PositionFormatter(x.MemberName, FormatGrading.Coarse)
                }).ToArray();
                var Columns = new List<ImpactResult.Column>();
                // Columns are grouped by period; with three positions, position 1 in period 2 gets
                // Index 1 + 2 * 3 = 7.
                for (int period = 0; period < OrgMitMassnahmen.Length; ++period)
                    Columns.AddRange(
                        zfac.Positions.Select((x, i) => new ImpactResult.Column
                        {
                            Ziel = x,
                            Index = i + period * zfac.Positions.Length,
                            ComputationPeriod = period,
                            Name = x.Position,
                            Label = culture.PositionLabel(x.Position, FormatGrading.Coarse),
                            OrgValue = OrgMitMassnahmen[period][x.Position],
                            FormatString = culture.PositionFormatter(x.Position, FormatGrading.Coarse)
                        }));
                // Assigned last, so any exception above leaves the previous result in place.
                m_result = new ImpactResult(OrgMitMassnahmen[0].bezeichnung, Rows, Columns.ToArray(), rimpact.Results);
            }
            catch (Exception err) { Evdavik.Services._CentralServices.ErrorHandler(Central.Instance).ReportError(err); }
        }
    }
}
