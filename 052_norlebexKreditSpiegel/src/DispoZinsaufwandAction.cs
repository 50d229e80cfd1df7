/*
 * Runs once per period for one simulation thread. It may first move cash against bank liabilities,
 * then derives how much of the overdraft credits is used. It refreshes every credit's limit for
 * the period and sums the limits. It then lets the shared splitter distribute either the whole
 * usage or only the excess over all limits, and it writes the total interest expense. Initialize
 * must run before Action to resolve the property accessors. The Last* values are kept for the
 * result sources to read afterwards.
 */
namespace norlebex.KreditSpiegel
{
    using Evdavik.Aggr;
    using Evdavik.Destiny;
    using Evdavik.Properties;
    using Evdavik.Sim;

    public class DispoZinsaufwandAction : IAction, IDispoRahmen
    {
        #region Fields
        protected IPropertyAccessor<double> i_lqMittel;
        protected IAdd a_lqMittel;
        protected IPropertyAccessor<double> i_vBanken;
        protected IPropertyAccessor<double> i_zinsaufwand;
        protected Competence m_Competence;
        protected readonly TDispo[] m_Dispo;
        protected readonly JARelation m_JARelation;
        protected double m_LastDispoInanspruchnahme;
        protected double m_LastDispoNominal;
        protected double m_LastDispoUeberziehung;
        protected double m_LastDispoZinsaufwand;
        protected readonly double m_MaxLimi;
        protected readonly DispoSplitter m_Splitter;
        #endregion

        #region Constructors

        /// <summary>
        /// The credit array belongs to this thread alone, while the splitter and the JARelation may
        /// be shared with other threads.
        /// </summary>
        public DispoZinsaufwandAction(int thread, double MaxLimi, DispoSplitter splitter, JARelation JArelation, TDispo[] Dispo)
        {
            m_Competence = new Competence { Thread = thread };
            m_MaxLimi = MaxLimi;
            m_Splitter = splitter;
            m_JARelation = JArelation;
            m_Dispo = Dispo;
        }
        #endregion

        #region Methods
        public void Action(ActionParameter param)
        {
            var vBanken = param.simperiod[i_vBanken];
            // The adjustment runs when cash exceeds a positive MaxLimi or when bank liabilities
            // fall below non-dispo liabilities; the second case applies even when MaxLimi is 0.
            if ((m_MaxLimi > 0 && param.simperiod[i_lqMittel] > m_MaxLimi) || vBanken < m_JARelation.NonDispoVerbindlichkeiten)
            {
                var dispoDiff = vBanken - m_JARelation.NonDispoVerbindlichkeiten;
                // Example: bank liabilities 500, non-dispo 200, cash 400, MaxLimi 300 give a
                // difference of 300 and a shift of min(300, 100) = 100. Cash falls to 300 and the
                // liabilities to 400. With liabilities of 150 the shift is -50, so cash rises by
                // 50 and the usage ends at 0.
                var dbetrag = dispoDiff < 0.0 ? dispoDiff : System.Math.Min(dispoDiff, param.simperiod[i_lqMittel] - m_MaxLimi);
                a_lqMittel.Add(param.simperiod, -dbetrag);
                vBanken -= dbetrag;
            }
            m_LastDispoInanspruchnahme = vBanken - m_JARelation.NonDispoVerbindlichkeiten;
            m_LastDispoNominal = 0.0;
            for (int i = 0; i < m_Dispo.Length; ++i)
            {
                // Limits are refreshed every period before they are summed, so the nominal total
                // matches this period's limits.
                m_Dispo[i].UpdateLimitEUR(param.Period);
                m_LastDispoNominal += m_Dispo[i].LastLimitEUR;
            }
            // Only usage above the combined limits counts as overdraft: a usage of 400 against
            // limits of 350 sends 50 to SplitUeberziehung. Otherwise SplitDispos receives the full
            // usage, which may be 0.
            m_LastDispoUeberziehung = System.Math.Max(0.0, m_LastDispoInanspruchnahme - m_LastDispoNominal);
            if (m_LastDispoUeberziehung > 0.0)
                m_LastDispoZinsaufwand = m_Splitter.SplitUeberziehung(m_Dispo, m_LastDispoUeberziehung, param);
            else
                m_LastDispoZinsaufwand = m_Splitter.SplitDispos(m_Dispo, m_LastDispoInanspruchnahme, param);
            param.simperiod[i_zinsaufwand] = m_JARelation.NonDispoZinsaufwand + m_LastDispoZinsaufwand;
        }
        public void Initialize(ActionParameter param)
        {
            i_zinsaufwand = param.SimTemplate.SafeWriteableAccessorOf<double>(m_JARelation.zinsaufwand);
            i_vBanken = param.SimTemplate.SafeAccessorOf<double>(m_JARelation.verbindlichkeitenAusgleich);
            i_lqMittel = param.SimTemplate.SafeAccessorOf<double>(m_JARelation.liquideMittelAusgleich);
            // The cash accessor must also implement IAdd, because Action books the cash shift
            // through it; otherwise the cast throws InvalidCastException.
            a_lqMittel = (IAdd)i_lqMittel;
        }
        #endregion

        public ICompetence Competence {
            get {
                return m_Competence;
            }
        }
        public double LastDispoInanspruchnahme {
            get {
                return m_LastDispoInanspruchnahme;
            }
        }
        public double LastDispoNominal {
            get {
                return m_LastDispoNominal;
            }
        }
        public double LastDispoUeberziehung {
            get {
                return m_LastDispoUeberziehung;
            }
        }
        public double LastDispoZinsaufwand {
            get {
                return m_LastDispoZinsaufwand;
            }
        }
    }
}
