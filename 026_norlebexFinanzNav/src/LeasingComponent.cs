/*
 * Builds leasing effects per alternative from the leasing inventory and adds them to alternative
 * periods. Alternative i is stored at index i−1 of el, and an empty leasing effect leaves its slot
 * null so CreateEffects adds nothing. CreateComponent must run before CreateEffects.
 */
using Evdavik.Sim;
using norlebex.Anlagespiegel;
using Evdavik.Documents;
using norlebex.Divers;
using Evdavik.Aggr;
using System.Windows.Forms;

namespace norlebex.FinanzNav
{
    public class LeasingComponent : SimComponent
    {
        protected EffectLeasing[] el;

        public override void CreateComponent(SimSetup setup)
        {
            IRDoc doc = setup.Context.Get<IRDoc>(Ctx.RDoc);
            IDocument localeDoc = setup.Context.Get<IDocument>(Ctx.Document);

            AnlageDoc adoc = new AnlageDoc(localeDoc);

            el = new EffectLeasing[setup.MaxAlternatives];
            for (int i = 1; i < setup.MaxAlternatives; i++)
            {
                EffectLeasing e = adoc.CreateLeasing((LeasingInventar)localeDoc["RatNav.LeasingInventar"], i);
                if (!e.IsEmpty) el[i - 1] = e;
            }
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            if (el[ini.Alternative - 1] != null)
                ini.AddEffect(el[ini.Alternative-1]);
        }
    }
}
