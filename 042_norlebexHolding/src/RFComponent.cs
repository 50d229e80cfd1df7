/*
 * Prepares a holding-wide risk-factor simulation. CreateComponent reads the holding data and
 * builds a factor inventory keyed by affiliate id, with key 0 holding the context document's own
 * factors. From it, SimRisikoFaktoren copies the holding's selected source factors under their
 * simulation ids, orders them by dependency and returns one shared effect. That effect and the
 * scenario code generated from the ordered factors are stored in the context. CreateEffects then
 * adds the same effect to every alternative and period, and a DestinyEffect to alternative 0.
 */
using norlebex.Jitter;
using norlebex.Risikofaktor;
using Evdavik;
using Evdavik.Aggr;
// using Evdavik.Algebra.Extensions;
// using Evdavik.Algebra.Types;
using Evdavik.Conversion;
using Evdavik.Destiny;
using Evdavik.Documents;
using Evdavik.Fluctuation;
// using Evdavik.Infrastructure.Exceptions;
using Evdavik.Matrix;
using Evdavik.Properties;
// using Evdavik.Scenarios.Mix;
using Evdavik.Services;
using Evdavik.Sim;
using Evdavik.TimeSeries;
using System;
using System.Collections.Generic;
using System.Linq;

namespace norlebex.Holding
{
    public class RFComponent : SimComponent
    {
        protected int m_years;
        protected RFEffect m_effect;
        protected HoldingData m_data;
        protected List<int> m_affiliateid;

        public RFComponent(int years)
        {
            m_years = years;
        }


        public override void CreateComponent(SimSetup setup)
        {
            var doc = setup.Context.Get<IDocument>(Ctx.Document);

            m_data = new SafeWrap<HoldingData>(doc, "VC.Holding").Content;
            // Affiliate ids in holding order, with 0 appended for the context document.
            m_affiliateid = new List<int>(from x in m_data.affiliates select x.id);
            m_affiliateid.Add(0);

            var faktoreninventar = new Dictionary<int, Assortment>() {
                { 0, Faktoren(doc) }
            };
            for (var i = 0; i < m_data.affiliates.Count; i++)
            {
                // Assumes Load() returns the affiliate documents in the same order as affiliates,
                // so index i matches affiliates[i].id.
                var a = m_data.Load()[i];
                faktoreninventar[m_data.affiliates[i].id] = Faktoren(a);
            }

            m_effect = SimRisikoFaktoren(faktoreninventar, m_years, out Assortment faktoren);
            setup.Context.Set(RF.TFI, m_effect);
            var code = RFCode.CreateRFCode(faktoren, setup.MaxPeriods);
            // The generated code lines are joined with "\n" into one string under RF.Code.
            var scenariocode = string.Join("\n", code);
            setup.Context.Set(RF.Code, scenariocode);
        }

        /// <summary>The document's factors, each defined one created in its scenario first (as 059's RFComponent does).</summary>
        static Assortment Faktoren(IDocument doc)
        {
            var defs = new RFDefinitions(doc);
            doc.RisikofaktorenInventar().CurrentSzenario.EnsureCreation(defs.All);
            return new Assortment(defs);
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            var doc = setup.Context.Get<IDocument>(Ctx.Document);
            var planjahre = doc.PlanJahresabschluesse();
            // The one RFEffect built in CreateComponent is shared by all alternatives and periods.
            ini.AddEffect(m_effect);
            // Period 0 is where 059's RFComponent adds the factors' impacts to the plan fluctuations; per
            // alternative that is not implemented, so only a document (subsidiary or group) with impacts is refused.
            if (ini.Period == 0 && ((IDocument)setup.Context["doc" + ini.Alternative]).RisikofaktorenInventar().Wirkungen?.Any() == true)
                throw new NotSupportedException("fluctuation per alternative not implemented");
            // The DestinyEffect is attached only to alternative 0, with rank 0.
            if (ini.Alternative == 0)
                ini.AddEffect(new DestinyEffect() { Rank = 0 });
        }

        protected RFEffect SimRisikoFaktoren(Dictionary<int, Assortment> faktoreninventar, int years, out Assortment faktoren)
        {
            // Distinct removes repeated sources, so each factor source is copied at most once.
            var rfk = m_data.Risikofaktoren.Select(x => x.GetSource()).Distinct().ToArray();

            var rfs = new List<Evdavik.TimeSeries.Risikofaktor>();
            var list = new List<ITSDef>();
            foreach (var kvp in rfk)
            {
                // A source whose affiliate has no inventory entry is skipped silently.
                if (faktoreninventar.ContainsKey(kvp.affiliate))
                {
                    var rf = faktoreninventar[kvp.affiliate][kvp.rfid];
                    // The time series and definition are copied and renumbered with the simulation
                    // id, so the inventories keep their own ids.
                    var rfc = rf.TimeSeries.CreateCopy();
                    var newdef = ((RFDef)rf.Def).CreateCopy();
                    rfc.id = kvp.simulationid;
                    newdef.m_id = kvp.simulationid;
                    rfs.Add(rfc);
                    list.Add(newdef);
                }
            }
            var sorted = RFSimulationAllItems.OrderbyDependency(rfs).ToArray();
            // Definitions are put in the same order as the dependency-sorted series, matching ID
            // to id without regard to case.
            faktoren = new Assortment(new RFSzenarioDefinitions(sorted,
                list.OrderByOtherArray(sorted, x => x.ID, y => y.id, StringComparer.OrdinalIgnoreCase)));
            return new HoldingRFEffect(sorted
                    .Select(f => new RFProcessArg(f.id, f.Parameter, f.Chain, -4, m_years))
                    .ToArray(), years);
        }
    }

    public class HoldingRFEffect : RFEffect
    {
        public HoldingRFEffect(RFProcessArg[] faktoren, int MaxYears) : base(faktoren, null as SparseMatrix, MaxYears)
        {

        }

        /// <summary>
        /// Reads the affiliate from the second '_'-separated field of the factor id: "_3_abc"
        /// splits into "", "3", "abc", giving affiliate 3. Throws if there is no '_' or that field
        /// is not an integer.
        /// </summary>
        public override IRandomInitializer CreateRI(string rfid, DestinyComposer composer)
        {
            var f = rfid.Split('_');
            if (f.Length < 2)
            {
                throw new InvalidOperationException("no _");
            }
            if (!int.TryParse(f[1], out int affiliate))
            {
                throw new InvalidOperationException("no affiliate");
            }
            return new HoldingRandomInitializer(affiliate, rfid, composer);
        }

    }

    public class HoldingRandomInitializer : RandomInitializer
    {
        int affiliate;

        public HoldingRandomInitializer(int affiliate, string rfid, DestinyComposer composer) :
            base(rfid, composer)
        {
            this.affiliate = affiliate;
        }

        /// <summary>
        /// Looks up another factor's dispenser in the same affiliate: with affiliate 3, extern_rfid
        /// "X" and name "n", the key is "_3_X_n".
        /// </summary>
        public Int<Dispenser> FindExtern(string extern_rfid, string name)
        {
            return m_composer.Find("_" + affiliate + "_" + extern_rfid + "_" + name);
        }
    }
}
