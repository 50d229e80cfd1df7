using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;
using Evdavik.Algebra.Optimization;

namespace Evdavik.Sim
{
  /// <summary>
  /// Container Unterstruktur für eine Alternative
  /// * ordnet den Perioden ihre Effekte zu
  /// * sorgt dafür dass die Ergebnisse an die zuständige Stelle kommen
  /// </summary>
  public sealed class Alternative:System.Collections.Generic.IEnumerable<AlternativePeriod>
  {
		/// <summary>
		/// History entries registered for this alternative; turned into a HistoryList per thread.
		/// </summary>
		private readonly PrepareHistoryList m_history;
		/// <summary>Perioden der Alternative.</summary>
		private readonly AlternativePeriod[] m_alt;
		/// <summary>Alternative-Nummer.</summary>
		private readonly int m_nr;
		/// <summary>Simulierte Perioden je Thread.</summary>
		public PropertyProvider[][] simperiods;
		/// <summary>Initiale Periodenwerte.</summary>
		public PropertyProvider[] orgperiods { get; }
		/// <summary>Werte der vorhergehenden Perioden.</summary>
		public PropertyProvider[] prevperiods { get; }

		/// <summary>
		///  Rahmen der Alternative, der Ergebnisse und Effekte erzeugt.
		/// </summary>
		private readonly IAlternativeFrame m_alternativeFrame;
    private ActionStageManager m_stagemanager;

    public PrepareHistoryList History { get { return m_history; } }
    /// <summary>
    /// Builds one AlternativePeriod per period; simperiods gets only the outer array per thread,
    /// and the inner arrays are filled elsewhere.
    /// </summary>
    public Alternative(int nr, int periods, int threads, PropertyProvider[] orgperiods, PropertyProvider[] prevperiods, IAlternativeFrame frame)
    {
      this.m_alt = new AlternativePeriod[periods];
      m_history = new PrepareHistoryList();
      for (int i = 0; i < periods; ++i)
      {
        this.m_alt[i] = new AlternativePeriod(i, nr, this);
      }
      this.m_nr = nr;
      this.orgperiods = orgperiods;
      this.prevperiods = prevperiods;
			this.simperiods = new PropertyProvider[threads][];
			this.m_alternativeFrame = frame;
    }

    /// <summary>
    /// Erzeugt die Alternative für einen Thread samt Historie und beanspruchten Positionen.
    /// </summary>
    /// <param name="thread">Nummer des Threads.</param>
    /// <returns>Alternative des Threads.</returns>
    public ThreadAlternative CreateAlternative(int thread)
		{
			// Collects the positions claimed by all periods; only the W accesses go to the thread.
			EffectedPositions ep = new EffectedPositions();
			for(int i = 0; i< m_alt.Length; i++)
			{
				m_alt[i].Claim(ep);
			}
			HistoryList history;
			if(m_history.Length != 0)
			{
				// History starts from the last earlier period, so prevperiods must not be empty.
				history = m_history.CreateHistory(prevperiods.Last());
			}
			else
			{
				history = new HistoryList(new IHistory[0]);
			}
			// Initialize must have run first and the stage manager must be locked; otherwise this
			// throws InvalidOperationException, and if Initialize never ran, a
			// NullReferenceException.
			if(!m_stagemanager.Locked)
			{
				throw new InvalidOperationException();
			}
			return new ThreadAlternative(thread, m_nr,
				this.simperiods[thread], this.prevperiods, this.orgperiods, 
				history, ep.ByOperation(op.W), m_stagemanager);
		}
		
		/// <summary>
		/// Liefert die Aktionsanbieter der angefragten Periode.
		/// </summary>
		public IEnumerable<IActionProvider> GetProvider(ActionCreateParam param)
		{
			// The period from the parameter must be in range, or this throws.
			return m_alt[param.period].GetProvider(param);
		}
		/// <summary>
		///  Anzahl der simulierten Perioden.
		/// </summary>
		public int Periods
		{
			get
			{
				return this.m_alt.Length;
			}
		}
		public int OrgPeriods
		{
			get
			{
				return this.orgperiods.Length;
			}
		}
		/// <summary>
		/// Indexer zum Zugriff auf eine einzelne <see cref="AlternativePeriod"/>
		/// </summary>
    public AlternativePeriod this[int period]
    {
      get
      {
        return this.m_alt[period];
      }
    }
    /// <summary>Alternative-Nummer.</summary>
    public int nr
    {
      get
      {
        return this.m_nr;
      }
    }

    /// <summary>Initialisiert die Effekte aller Perioden, jeden Effekt nur einmal.</summary>
    /// <param name="ini"> Initialisierer des Lauf-Algorithmus.</param>
    /// <param name="action">Initialisierungsaktion.</param>
    public void Initialize(Effect.Initializer ini,Effect.IniAction action)
    {
      // The shared initializer is given alternative and period, so its state belongs to the last
      // call.
      ini.action = action;
      ini.Alternative = this;
      m_stagemanager = ini.StageManager;
      // A single set across all periods means an effect used in several periods is initialized
      // only once.
      var HandledEffects = new HashSet<Effect>();
      for (int period = 0; period < this.Periods; ++period)
      {
        ini.period = period;
        this.m_alt[period].Initialize(ini,HandledEffects);
      }
    }

    /// <summary>
    /// Like Initialize, but the caller passes the set, so effects can be skipped across several
    /// alternatives.
    /// </summary>
    public void InitializeOnce(Effect.Initializer ini,HashSet<Effect> initialized)
    {
      for (int period = 0; period < this.Periods; ++period)
      {
        m_alt[period].InitializeOnce(ini, initialized);
      }
    }

    /// <summary>
    /// Ruft für jede Periode ihre Claim-Methode auf.
    /// </summary>
    public void Claim(EffectedPositions ep)
    {
			for (int i = 0; i < this.Periods; ++i)
			{
				this.m_alt[i].Claim(ep);
			}
    }
		/// <summary>
		/// Überträgt die initialen Perioden in die simulierten Perioden.
		/// </summary>
		/// <param name="context">Kontext der Aktion</param>
		/// <param name="SimTemplate">Bezugsrahmen für die Simulation.</param>
		public void OrgPeriodsToSimPeriods(SimulationContext context, ProviderTemplate SimTemplate)
		{
			m_alternativeFrame.OrgPeriodsToSimPeriods(context, this, SimTemplate);
		}
		/// <summary>
		/// Results come before effects in every period.
		/// </summary>
		public void PrepareAlternative(SimulationContext context)
		{
			foreach (var period in this.m_alt)
			{
				m_alternativeFrame.CreateResults(context, period);
				m_alternativeFrame.CreateEffects(context, period);
			}
		}

		IEnumerator<AlternativePeriod> IEnumerable<AlternativePeriod>.GetEnumerator()
    {
      return ((IEnumerable<AlternativePeriod>)m_alt).GetEnumerator();
    }

    System.Collections.IEnumerator  System.Collections.IEnumerable.GetEnumerator()
    {
      return m_alt.GetEnumerator();
    }
  }
}
