/*
 * Turns an inventory's articles into per-thread simulation actions, and separately reports summed
 * asset values. InvEffect builds, once per thread, a trajectory for every article and hands them
 * to PeriodCreator. PeriodCreator orders all event times and groups the resulting events into
 * periods within plan years, starting a new period wherever an event needs fresh group sums.
 * InvAction then replays one year's periods per call and writes the summed current snapshot
 * columns into the simulation targets that InvMap names. AssetPropertySource sums preview snapshot
 * columns of all articles of an inventory at a provider's end date.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.CodeDom.Compiler;
using System.Linq;
using Evdavik.Properties;
using Evdavik.Sim;
using Evdavik.Compiler;
using Evdavik.Documents;
using static Evdavik.Central;
using Evdavik.Destiny;

namespace Evdavik.Inventory
{
    /// <summary>
    /// Computes a property value as the sum of named snapshot columns across every article of one
    /// inventory.
    /// </summary>
    public class AssetPropertySource : IComplexPropertySource
    {
        private Inventar m_inventar;
        private string m_memberkey;
        private IEnumerable<string> m_sources;

        /// <summary>
        /// sources are the column names that GetValue adds up; memberkey appears only in the error
        /// message. Null sources throw ArgumentNullException and an empty set throws
        /// InvalidProgramException, so a constructed source has at least one column.
        /// </summary>
        public AssetPropertySource(Inventar inventar, string memberkey, IEnumerable<string> sources)
        {
            m_inventar = inventar;
            m_memberkey = memberkey;
            m_sources = sources;
            if (sources == null)  throw new ArgumentNullException("sources==null");
           if( sources.Count()==0)   throw new System.InvalidProgramException(string.Format("Source.Count=0 Group={0} Member={1} ",m_inventar.Name,memberkey));
        }

       
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged
        {
            add { throw new System.NotImplementedException(); }
            remove { throw new System.NotImplementedException(); }
        }

        #region IComplexPropertySource Members

        /// <summary>
        /// Refreshes the inventory, then takes the date stored under "enddate" in the provider. For
        /// each article it adds every source column of the snapshot that Preview.Spots.At returns
        /// for that date; an article with no snapshot there adds nothing. Example: sources {a, b},
        /// one article with a=3 and b=4, and one article without a snapshot, yield 7. The lock on
        /// the instance serialises concurrent calls on the same source.
        /// </summary>
        double IComplexPropertySource.GetValue(PropertyProvider p)
        {
            lock (this)
            {
                m_inventar.UpdateAll();
                DateTime time = p.ItemObject<DateTime>("enddate");
                double value = 0;
                foreach (Article invArticle in m_inventar.List)
                {
                        SnapShot spot=invArticle.Preview.Spots.At(time);
                        if (spot != null)
                        {
                            foreach (string colname in m_sources)
                            {
                                value += spot[colname];
                            }
                        }
                    
                }

                return value;
            }
        }

        /// <summary>
        /// Nothing to prepare: every input comes from the constructor or from the provider passed
        /// to GetValue.
        /// </summary>
        void IComplexPropertySource.Initialize(ProviderTemplate t)
        {
        }

        #endregion
    }


    /// <summary>
    /// Keeps the group name, member name and column list needed to build an AssetPropertySource for
    /// a given document.
    /// </summary>
    public class AssetPropertyCreator : IComplexPropertyCreator
    {
        private string groupname;
        private string membername;
        private IEnumerable<string> sources;

        public AssetPropertyCreator(string groupname, string membername, IEnumerable<string> sources)
        {
            this.groupname = groupname;
            this.membername = membername;
            this.sources = sources;
        }

        #region IComplexPropertyCreator Members
        public bool IsIndependent
        {
            get { throw new System.NotImplementedException(); }
        }

        /// <summary>
        /// doc must implement IDocument, and the entry stored in it under the fixed key must be an
        /// IInventoryStock, because a failed as-cast leaves null. The inventory named by groupname
        /// is then wrapped in a new AssetPropertySource.
        /// </summary>
        public IComplexPropertySource CreateProperty(object doc)
        {
            Inventar id = (((IDocument)doc)["NORLEBEX.Inventar"] as IInventoryStock).GetInventar(groupname);

            return ComplexProperty.Create(this, new AssetPropertySource(id, membername, sources));
        }

       
        IComplexPropertySource IComplexPropertyCreator.CreateProperty(object custom)
        {
            throw new System.NotImplementedException();
        }

        #endregion
    }
    /// <summary>
    /// A batch of inventory events that run together as one step of a simulated year.
    /// </summary>
    public class PeriodInYear
    {
        InvArticle[] m_events;
        public PeriodInYear( InvArticle[] events)
        {
            this.m_events = events;
        }
        /// <summary>
        /// Runs the events in array order. PeriodCreator fills that array by ascending event time
        /// and, within one time, by trajectory order.
        /// </summary>
        public virtual void Action()
        {
            for (int i = 0; i < m_events.Length; i++)
            {
                m_events[i].Action(); 
            }
        }
        /// <summary>
        /// Lists each event's text, each one followed by a newline.
        /// </summary>
        public override string ToString()
        {
            List<string> list= new List<string>();
            foreach (InvArticle ein in m_events)
            {
                list.Add(string.Format("{0}\n",ein.ToString()));
            }
            return string.Join<string>(String.Empty,list.ToArray());
        }

    }
    /// <summary>
    /// A period that, after its own events run, refreshes the group sums needed by the events that
    /// come after it.
    /// </summary>
    class PeriodInYearWithSum : PeriodInYear
    {
        private string[] NeededSum;
        private IPropertyAccessor<double>[] NeededSumAcc;
       
        PropertyProvider sums;
        /// <summary>
        /// Resolves one double accessor per needed sum name from the sum provider's template, up
        /// front, so that Action does no name lookups.
        /// </summary>
        public PeriodInYearWithSum(InvArticle[] events,string[] NeededSum,ITrajectoryInventar inv,PropertyProvider sum) : base(events)
        {
            this.NeededSum = NeededSum;
            this.inv = inv;
            this.sums= sum;
            NeededSumAcc=new IPropertyAccessor<double>[NeededSum.Length];
            for (int i = 0; i < NeededSum.Length; i++)
            {
                NeededSumAcc[i] = sum.Template.SafeAccessorOf<double>(NeededSum[i]);
            }
        }
        private ITrajectoryInventar inv;

        /// <summary>
        /// Each needed sum is rebuilt from zero as the total of that column in the current snapshot
        /// of every trajectory that has snapshots, and is then stored in the shared sum provider.
        /// Example: current values 10 and 15, plus one trajectory without snapshots, give 25.
        /// </summary>
        public override void Action()
        {
            base.Action();
            foreach (var acc in NeededSumAcc)
            {
                double value = 0;
                foreach (Trajectory tr in inv.TrajectoryInventar)
                {
                    if (tr.Spots.Count > 0)
                    {
                        value+= tr.Spots.Current()[acc]; 

                    }
                }
                sums[acc] = value;
            }
        }
    }
    /// <summary>
    /// Splits the events of an event context's trajectories into yearly lists of periods.
    /// </summary>
    public class PeriodCreator
    {
        ITrajectoryInventar m_inv;
        /// <summary>
        /// Group sum provider taken from the event context and passed to each period that computes
        /// sums.
        /// </summary>
        public PropertyProvider Sum { get; private set; }
        /// <summary>
        /// Sum names requested by the events gathered since the last period with sums was closed.
        /// </summary>
        HashSet<string> NeededSum = new HashSet<string>();
      
        /// <summary>
        /// One array of periods per plan year, filled by CloseYear.
        /// </summary>
        protected internal List<PeriodInYear[]> years = new List<PeriodInYear[]>();
        /// <summary>
        /// Events gathered for the period that is still open.
        /// </summary>
        private List<InvArticle> eventlist = new List<InvArticle>();
        private List<PeriodInYear> currentYear = new List<PeriodInYear>();
        /// <summary>
        /// Collects the distinct event times of all trajectories and resets each trajectory's
        /// snapshots. It then walks the times in ascending order, limiting each trajectory's
        /// enumerator to that time and wrapping the events it yields. Events join the open period,
        /// and the period is closed only once sums have been requested, so the sums are refreshed
        /// after the earlier events and before the ones that need them. Example: times t1, t2, t3
        /// where only t2's event needs S give the periods [e1] (computing S) and [e2, e3].
        /// </summary>
        public PeriodCreator(EventContext ec, bool SeparateByYear, PropertyTemplate template)
        {
            HashSet<DateTime> times = new HashSet<DateTime>();
            List<EventEnumerator>  enumerators = new List<EventEnumerator>();
            List<Trajectory> list = new List<Trajectory>();

            this.m_inv = ec.trajectory;
            this.Sum = ec.InventorySum;
            foreach (Trajectory tr in ec.trajectory.TrajectoryInventar)
            {
                foreach (ArticleEvent e in tr.Events)
                {
                    times.Add(e.Time);
                }
                tr.Spots = tr.Article.CreateSpots(template,null);
                // enumerators and list share the index j, which ties each event back to its
                // trajectory.
                enumerators.Add(tr.GetEventEnumerator());
                list.Add(tr);
            }
            if (times.Count > 0)
            {
                List<DateTime> sorted = new List<DateTime>(times);
                sorted.Sort();
                for (int i = 0; i < sorted.Count; i++)
                {
                    // Every plan year whose end date lies before the current time's date is closed
                    // first, so years stays aligned with the indices of ec.plan. ec.plan must
                    // therefore hold an entry for each year reached.
                    if (SeparateByYear)
                    {
                        while (sorted[i].Date > ec.plan[years.Count].enddate.Date)
                        {
                            CloseYear();
                        }
                    }
                    List<InvArticle> outlist= new List<InvArticle>();
                    for (int j = 0; j < enumerators.Count; j++)
                    {
                        enumerators[j].SetLimit(sorted[i]);
                        foreach (ArticleEvent aEvent in enumerators[j])
                        {
                            outlist.Add(new InvArticle(list[j], aEvent));
                            IEnumerable<string> neededsum= aEvent.NeedsGroupSum();
                            if (neededsum!=null)
                            {
                                NeededSum.UnionWith(neededsum);
                            }
                        }
                    }
                    // Closing here ends the open period with the sum names just collected, so the
                    // sums are attached to the period before the events that asked for them.
                    if (NeededSum.Count > 0)
                    {
                        ClosePeriod();
                    }
                    eventlist.AddRange(outlist);
                }
            }
            // The last year is closed unconditionally, so Years has at least one entry even when
            // there are no events.
            CloseYear();
        }
        /// <summary>
        /// Builds a period from the gathered events, with sums if any names were requested, then
        /// clears both collections. With no gathered events it does nothing, and the requested
        /// names are kept for the next period that closes.
        /// </summary>
        protected void ClosePeriod()
        {
            if (eventlist.Count > 0)
            {
                PeriodInYear pe;
                if (NeededSum.Count == 0)
                {
                    pe=new PeriodInYear(eventlist.ToArray());
                }
                else
                {
                    pe = new PeriodInYearWithSum(eventlist.ToArray(), NeededSum.ToArray(),m_inv,Sum);
                }
                currentYear.Add(pe);
                eventlist.Clear();
                NeededSum.Clear();
            }
        }

        /// <summary>
        /// Ends the open period and stores the year's periods; a year can end up with none.
        /// </summary>
        protected void CloseYear()
        {
            ClosePeriod();
            years.Add(currentYear.ToArray());
            currentYear.Clear();
        }

        /// <summary>
        /// Returns a fresh outer array; the inner per-year arrays are the stored ones.
        /// </summary>
        public PeriodInYear[][] Years { get { return years.ToArray(); } }
    }

    /// <summary>
    /// Binds one event to the trajectory it acts on.
    /// </summary>
    public class InvArticle
    {
        public readonly Trajectory traject;
        public readonly ArticleEvent aEvent;
        public InvArticle(Trajectory traject, ArticleEvent aEvent)
        {
            this.traject = traject;
            this.aEvent = aEvent;
        }
        /// <summary>
        /// Applies the event to the trajectory's arguments.
        /// </summary>
        public void Action()
        {
            aEvent.Action(traject.Arguments);
        }
        public override string ToString()
        {
            return string.Format("{0}:{1}={2}; {3}", traject.Article.GetType().Name, traject.Article.Id, traject.Article.Label, aEvent.Description);
        }
    }

    /// <summary>
    /// Replays one thread's inventory periods for a simulated year and copies mapped snapshot
    /// totals into the simulation values.
    /// </summary>
    public class InvAction : IAction
    {
        PeriodInYear[][] PeriodsPerYear;
        PropertyProvider sums;
        Competence m_Competence;
        ITrajectoryInventar m_inv;
        ArticleColumnMap[] m_map;

        /// <summary>
        /// Takes the finished year list and sum provider from the period creator. inv must hold the
        /// same trajectories the periods act on, because Action reads their snapshots.
        /// </summary>
        internal InvAction(int thread, int MaxYears, InvMap map, PeriodCreator pc, ITrajectoryInventar inv)
        {
            m_map = map.Map;
            m_inv = inv;
            this.PeriodsPerYear = pc.Years;
            sums = pc.Sum;
            m_Competence = new Competence() { thread = thread };
        }
      
        public override string ToString()
        {
            List<string> all = new List<string>();
            for (int i = 0; i < PeriodsPerYear.Length; i++)
            {
                for (int j = 0; j < PeriodsPerYear[i].Length; j++)
                {
                    all.Add(string.Format("[{0},{1}]: {2}",i,j,PeriodsPerYear[i][j].ToString()));
                }
            }
            return string.Join("\n",all.ToArray());
        }
        #region IAction Members
        public ICompetence Competence
        {
            get { return m_Competence; }
        }
        /// <summary>
        /// Holds only for years for which PeriodCreator built a period array; Action indexes the
        /// year list with the period and depends on this.
        /// </summary>
        public bool ValidFor(int year)
        {
            return year < this.PeriodsPerYear.Length;
        }
        /// <summary>
        /// At period 0 the snapshots of every trajectory are cleared, so a new run starts from
        /// nothing. Then every period of the year runs in order. Each mapped target is set to the
        /// sum of its column across the current snapshots of the trajectories that have any.
        /// Example: column x mapped to x_A, with current x values of 5 and 7 and one empty
        /// trajectory, gives x_A = 12.
        /// </summary>
        public void Action(ActionParameter param)
        {
            // param must be a RandomParameter, since the cast throws otherwise.
            if (((RandomParameter)param).Period == 0)
            {
                foreach (Trajectory traj in m_inv.TrajectoryInventar) //all values are new calculated (clear)
                {
                    traj.Spots.Clear();
                }
            }

            foreach (PeriodInYear pe in PeriodsPerYear[((RandomParameter)param).Period])
            {
                pe.Action();
            }
            // All targets are zeroed before summing, so two map entries that share a target add
            // up.
            foreach (var m in m_map)
            {
                param.simperiod[m.target] = 0;
            }
            foreach (Trajectory nextTraject in this.m_inv.TrajectoryInventar)
            {
                if (nextTraject.Spots.Count>0)
                {
                    SnapShot snap = nextTraject.Spots.Current();
                    foreach (var m in m_map)
                    {
                        param.simperiod[m.target] += snap[m.column];
                    }
                }

            }
            
        }
        #endregion


        public void Initialize(ActionParameter param)
        {
        }
    }
    /// <summary>
    /// Column-to-target mapping for one inventory.
    /// </summary>
    public class InvMap
    {
        ArticleColumnMap[] m_map;
        public ArticleColumnMap[] Map
        {
            get { return m_map; }
        }
        /// <summary>
        /// Copies the maps of the inventory's group and suffixes each target with an underscore and
        /// the inventory name. For example, "Value" for inventory "A" becomes "Value_A", which
        /// keeps targets of different inventories apart.
        /// </summary>
        public InvMap(string inventory, ArticleGroup def)
        {
            ArticleGroup group = def.FindGroup(inventory);
            m_map = new ArticleColumnMap[group.__maps.Length];
            for (int i = 0; i < group.__maps.Length; i++)
            {
                m_map[i] = new ArticleColumnMap() { column = group.__maps[i].column, target = string.Format("{0}_{1}", group.__maps[i].target, inventory) };
            }
        }
        public void Dump(IndentedTextWriter writer)
        {
            foreach (var m in Map)
            {
                writer.WriteLine("{0}=>{1}", m.column, m.target);
            }
        }
    }
    /// <summary>
    /// Simulation effect that builds an inventory's trajectories and periods for each thread and
    /// returns an InvAction for regular-stage periods.
    /// </summary>
    public class InvEffect : Effect
    {
        /// <summary>
        /// One action per thread id, created on the first request from that thread.
        /// </summary>
        protected Dictionary<int, InvAction> m_clones;
        public InvEffect(Inventar inv, EventContext ec, PropertyTemplate template, ArticleDefinition def)
        {
            m_inv = inv;
            m_ec = ec;
            m_map = new InvMap(inv.Name, def.Classification);
            m_def = def;
            m_template = template;
        }
        Inventar m_inv;
        EventContext m_ec;
        InvMap m_map;
        PropertyTemplate m_template;
        ArticleDefinition m_def;
#region Imp Effect
        public override void Initialize(Effect.Initializer ini)
        {
        }

        /// <summary>
        /// Only the regular stage gets an action; other stages get null. The first call for a
        /// thread builds one trajectory per article, with fresh snapshots and rebuilt events, and
        /// derives the periods from them. Later calls reuse that thread's action. Periods beyond
        /// the built years get null.
        /// </summary>
        public override IAction CreateStagedAction(ActionCreateParam param)
        {
            if (param.stage==StageID.regular)
            {
                if (m_clones == null)
                {
                    m_clones = new Dictionary<int, InvAction>();
                }
                if (!m_clones.ContainsKey(param.thread))
                {
                    // The event context is filled with this inventory, its trajectories and a group
                    // sum provider for this thread alone before events are rebuilt and periods are
                    // created, since both read it.
                    m_ec.Inventar = m_inv;
                    m_ec.InventorySum = m_template.CreateProvider(true);
                    List<Trajectory> list = new List<Trajectory>();
                    for (int i = 0; i < m_inv.List.Count; i++)
                    {
                        Trajectory tr = new Trajectory(m_inv.List[i]);
                        tr.Spots = m_inv.List[i].CreateSpots(m_template,null);
                        m_inv.List[i].RebuildEvents(tr, m_ec);
                        list.Add(tr);
                    }
                    // PeriodCreator reads its trajectories from here, and the action gets a
                    // separate wrapper over the same list, so both work on the same trajectory
                    // objects.
                    m_ec.trajectory = new MyTrajectory(list);
                    PeriodCreator pc= new PeriodCreator(m_ec,  true,m_template);
                    m_clones[param.thread] = new InvAction(param.thread, 10, m_map, pc,new MyTrajectory(list));
                }   


                InvAction act= m_clones[param.thread];
                if (!act.ValidFor(param.period))
                {
                    return null; //invalid for that year
                }
                return act;
            }
            return null;
        }

        public override void Dump(IndentedTextWriter writer)
        {
            writer.WriteLine("Anlageinventar {0}",m_inv.Name);
            writer.Indent++;
            writer.WriteLine("Mapping:");
            m_map.Dump(writer);
            writer.Indent--;
        }

        /// <summary>
        /// Registers every mapped target as written by this effect, on top of what the base class
        /// claims.
        /// </summary>
        public override void Claim(EffectedPositions ep)
        {
            base.Claim(ep);
            foreach (var m in m_map.Map)
            {
                ep.Add(m.target, op.write);
            }
        }
#endregion
        /// <summary>
        /// Exposes a given trajectory sequence as it is, without copying it.
        /// </summary>
        protected class MyTrajectory : ITrajectoryInventar
        {
            IEnumerable<Trajectory> list;
            public MyTrajectory(IEnumerable<Trajectory> list)
            {
                this.list = list;
            }
            #region ITrajectory Members

            public IEnumerable<Trajectory> TrajectoryInventar
            {
                get { return list; }
            }

            #endregion
        }
    }
}
