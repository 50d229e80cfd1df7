/*
 * Holds the state of one alternative within one thread: its period property providers, its
 * per-period action containers, its history and a stage controller. Initialize prepares the
 * history and then each period in order, pointing the shared parameter at that period and this
 * alternative before each one. SafeToCache saves each simulation period into a cache so that
 * actions can restore it later.
 */
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;

namespace Evdavik.Sim
{
    public class ThreadAlternative
    {
        public readonly int thread;
        public readonly PropertyProvider [] simperiods;
        /// <summary>
        /// The constructor does not set periods; ThreadLoop assigns it before Initialize, which
        /// iterates it.
        /// </summary>
        public ThreadAlternativePeriod[] periods { get; set; }
        public readonly PropertyProvider [] prevperiods ;
        public readonly PropertyProvider [] orgperiods;
        public readonly HistoryList History;
        public readonly StageController Abort;
        readonly IEnumerable<string> EffectedItems;

        public readonly int alternative;


        public ThreadAlternative(int thread, int alternative, PropertyProvider [] simperiods, PropertyProvider [] prevperiods,  PropertyProvider [] orgperiods, HistoryList History,IEnumerable<string> EffectedItems,
            IReadonlyStageManager stagemanager)
        {
            this.thread=thread;
            this.alternative=alternative;
            this.simperiods=simperiods;
            this.prevperiods = prevperiods;
            this.orgperiods=orgperiods;
            this.History = History;
            this.EffectedItems = EffectedItems;
            // Abort tracks this alternative's current stage; ThreadLoop subscribes to its
            // StageChanged and resets it at loop start.
            Abort = new StageController( thread, alternative, stagemanager);
        }

        public void Initialize(ActionParameter param)
        {
            History.InitializeFromTemplate (param.SimTemplate );

            for (int nPer = 0; nPer < periods.Length; nPer++)
            {
                param.SetPeriod(nPer);
                param.SetAlternative(alternative, this);
                periods[nPer].Initialize(param);
            }
        }

        public Properties.ICache [] SafeToCache()
        {
            List<ICache> res = new List<ICache>();
            // If the first simulation period is null, no cache is made and an empty array is
            // returned.
            if (simperiods [0] !=null)
            { 
                ProviderTemplate templ = simperiods[0].Template;
                // For a class-based template, the first CreateCache call only tests for support; a
                // fresh cache per period then stores that period's state.
                if (templ is ClassBasedTemplate ct && ct.CreateCache ("Default")!=null)
                {
                    for (var i = 0; i < simperiods.Length; i++)
                    {
                        ICache cache = ct.CreateCache("Default");
                        cache.SaveToCache(simperiods[i]);
                        res.Add(cache);
                    }
                    return (res.ToArray());
                }

                // Otherwise each period gets a Plancache over double accessors for the affected
                // item names, looked up on the first period's template.
                List<IPropertyAccessor<double>> ac = new List<IPropertyAccessor<double>>();
                for (var i = 0; i < simperiods.Length; i++)
                {
                    ac.Clear();
                    ac.AddRange(EffectedItems.Select(s => templ.SafeAccessorOf<double>(s)));
                    Plancache pc = new Plancache(thread, i, ac.ToArray());
                    pc.SaveToCache(simperiods[i]);
                    res.Add(pc);
                }
            }
            return (res.ToArray());
        }

    }
}
