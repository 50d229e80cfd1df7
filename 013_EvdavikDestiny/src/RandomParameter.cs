/*
 * Holds, for one thread, the list of per-period polls and the current poll, and routes indexed
 * reads and writes of drawn numbers to them. SetPeriod must run before the current-period indexer
 * is used, because it is what sets the current poll. Periods run from -NegPeriods to PosPeriods -
 * 1, where PosPeriods is the number of polls minus NegPeriods. DumpSamples and ToString index
 * PeriodicPolls with those possibly negative periods.
 */
using System;
using System.Collections.Generic;
using Evdavik.Sim;
using System.Text;
using System.Diagnostics;

namespace Evdavik.Destiny
{
    public class RandomParameter : IDispensation, IDispensationBuffer
    {
        public int Loop { get; set; }

        public int Period { get { return m_period; } }

        protected int m_period;

        public int Thread { get { return m_thread; } }

        protected readonly int m_thread;

        /// <summary>
        /// Because of the Conditional attribute, calls are compiled only where DEBUG is defined at
        /// the call site. The base version does nothing.
        /// </summary>
        [Conditional("DEBUG")]
        public virtual void Validate(ICompetence comp, object source) { }

        private IPoll m_CurrentPoll;

        #region IDispensation

        private int m_negPeriods;

        public int NegPeriods
        {
            get { return m_negPeriods; }
            set { m_negPeriods = value; }
        }

        [Obsolete("use CurrentPoll directly")]
        public IPoll RandomSample { get { return m_CurrentPoll; } }

        /// <summary>
        /// Periode, Sample
        /// </summary>
        public IList<IPoll> PeriodicPolls { get; set; }

        /// <summary>
        /// Returns the stored poll without the null check that SetPeriod makes.
        /// </summary>
        public IPoll Poll(int period)
        {
            return PeriodicPolls[period];
        }

        public IPoll CurrentPoll { get { return m_CurrentPoll; } }


        #endregion

        public RandomParameter()
        {
            m_thread = 0;
        }

        public RandomParameter(int thread)
        {
            m_thread = thread;
        }

        public void SetPeriod(int period)
        {
            // The period is stored before the null check, so if a null poll throws, Period has
            // already changed and CurrentPoll is null.
            m_period = period;
            m_CurrentPoll = PeriodicPolls[period];
            if (m_CurrentPoll == null)
            {
                throw new ArgumentNullException(string.Format("Poll of Period {0} is null", period));
            }
        }

        /// <summary>
        /// Numbers each distinct sampler in order of first appearance across all periods. A sampler
        /// seen again is marked with "*", which shows where slots or periods share a sampler.
        /// Example: period 0 holding A and B, then period 1 holding A and C, gives "1,2," and then
        /// "*1,3,".
        /// </summary>
        public void DumpSamples()
        {
            var a = new StringBuilder(); 

            var dict = new Dictionary<ISampler, int>(); 

            var i=1;

            for (int p = -m_negPeriods; p < ((IDispensation)this).PosPeriods; p++)
            {
                a.AppendFormat("Period {0,2}: ", p);

                var sample = PeriodicPolls[p];

                for (int c = 0; c < sample.RandomSample.Count; c++)
                {
                    var s = sample.RandomSample[new Int<Dispenser>(c)];

                    if (!dict.ContainsKey(s))
                    {
                        dict[s]= i++;
                    }
                    else
                    {
                        a.Append("*");
                    }

                    a.AppendFormat(dict[s]+",");
                }

                a.AppendLine();    
            }

          
        }

        public override string ToString()
        {
            var st=new StringBuilder();
            for (int p = -m_negPeriods;p<((IDispensation)this).PosPeriods;p++)
            {
                st.AppendFormat("Period {0,2}: {1}\r\n", p,
                    PeriodicPolls[p].ToString() );
            }
            return st.ToString();
        }

        #region IDispensation Members

        double IDispensation.this[int period, Int<Dispenser> Index]
        {
            get
            {
                return PeriodicPolls[period][Index];
            }
            set
            {
                // Checks the poll, then its sample, then the sampler, so the exception names the
                // first level that is missing.
                if (PeriodicPolls[period]==null)
                {
                    throw new InvalidOperationException(
                        string.Format("PeriodicPoll[{0}] == null",period));
                }

                if (PeriodicPolls[period].RandomSample == null)
                {
                    throw new InvalidOperationException(
                        string.Format("PeriodicPoll[{0}].RandomSample == null", period));
                }

                if (PeriodicPolls[period].RandomSample[Index] == null)
                {
                    throw new InvalidOperationException(
                        string.Format("PeriodicPoll[{0}].RandomSample[{1}]==null", period, Index));
                }

                   ((IDoubleSampler)PeriodicPolls[period].RandomSample[Index]).number = value;
                
            }
        }

        /// <summary>
        /// Works on the poll chosen by SetPeriod. Unlike the period indexer, its setter makes no
        /// null checks.
        /// </summary>
        double IDispensation.this[Int<Dispenser> Index]
        {
            get
            {
                return m_CurrentPoll[Index];
            }
            set
            {
                 ((IDoubleSampler)m_CurrentPoll.RandomSample[Index]).number = value;
            }
        }

        /// <summary>
        /// Example: 5 polls with NegPeriods 2 gives PosPeriods 3, so the periods are -2 to 2.
        /// </summary>
        int IDispensation.PosPeriods { get {return PeriodicPolls.Count - m_negPeriods; } }

        #endregion
    }
}
