/*
 * Computes a fixed-year impact and reuses the multi-year table layout. The plans from the chosen
 * period onward, optionally capped at MaxPeriods, become a sequence, the modifiers are applied to
 * it, and a fixed-year rating impact runs over the whole sequence. Each target position from the
 * factory carries its own offset period, so columns are not repeated per period. The inherited
 * CreateColumns turns that offset into the column's period and label.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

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
    public class RenderUniversalImpactFixedYear : RenderUniversalImpactMultiYear
    {
        public RenderUniversalImpactFixedYear() : base() { }

        protected override void OnDocumentChanged()
        {
            // A null target list counts as empty here, so the guard returns before indexing.
            if (doc == null || (m_data?.Zielposition?.Count ?? 0) == 0 ||
                m_data?.Zielposition[0]?.IsValid != true) return;
            try
            {
                if (m_data.Period >= doc.planungen.Length) m_data.Period = 0;
                var pl = doc.planungen.Skip(m_data.Period);
                if (m_data.MaxPeriods != null) pl = pl.Take((int)m_data.MaxPeriods);
                var org = pl.First();
                // j is derived from the first plan of the slice at period 0, before the modifiers
                // run.
                var j = RenderRatingImpact.Ausgleicher(org, 0, doc.doc);
                var OrgMitMassnahmen = new JAROSequenceAlternativeManager("OrgMitMassnahmen", pl).Sequence;
                var mods = RenderRatingImpact.ModifierInclAusgleicher(doc.doc);
                // Modifiers are applied before the factory objects are built, so the array handed
                // to the function factory already includes them.
                mods?.Apply(OrgMitMassnahmen);
                var zfac = new ZFactory(10, m_data.Zielposition, OrgMitMassnahmen.Length);
                // Pairs each working copy with its original and its index; Zip stops at the
                // shorter sequence.
                var IPeriods = new JAROSequenceAlternativeManager("Arbeitskopie", OrgMitMassnahmen).Sequence.Zip(
                    OrgMitMassnahmen.Select((x, i) => new { x, i }),
                    (a, o) => new ImpactPeriod(o.i, a, o.x)).ToArray();

                var sc = new RatingImpact.FunctionFactoryFixedYear(zfac,
                    KorrelatedGrowth.Create(doc.planparameter), j, OrgMitMassnahmen.ToArray());
                var rimpact = new RatingImpactFixedYear(zfac, m_data.Period, IPeriods, sc, m_data.Aenderungspositionen);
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
                // OrgValue is read from the period given by the position's offset, so offset 2
                // reads the third plan of the slice. Index carries no period term because every
                // column already has its own period.
                Columns.AddRange(
                    zfac.Positions.Select((x, i) => new ImpactResult.Column
                    {
                        Ziel = x,
                        Index = i,
                        ComputationPeriod = x.OffsetPeriod,
                        Name = x.Position,
                        Label = culture.PositionLabel(x.Position, FormatGrading.Coarse),
                        OrgValue = OrgMitMassnahmen[x.OffsetPeriod][x.Position],
                        FormatString = culture.PositionFormatter(x.Position, FormatGrading.Coarse)
                    }));
                m_result = new ImpactResult(OrgMitMassnahmen[0].bezeichnung, Rows, Columns.ToArray(), rimpact.Results);
            }
            catch (Exception err) { Evdavik.Services._CentralServices.ErrorHandler(Central.Instance).ReportError(err); }
        }
    }
}
