/*
 * Estimates joint default probabilities for two alternatives. For each simulation loop, it finds
 * the first period in which the named condition holds under alternative 0 and under alternative 1,
 * and counts that pair in a matrix. SCCC turns one matrix cell into a probability by dividing it
 * by the total number of loops. IAction.Initialize creates a condition buffer for each simulation
 * period and a two-slot array for each thread. Action picks both of these under a lock, resets the
 * slots at period 0 and records the first period in which the condition is met. When alternative 1
 * reaches the last period, Action increments the matching cell, so alternative 0 must already have
 * run for that loop.
 */
using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using Evdavik.Framework;
using Evdavik.BaseData;
using Evdavik.Documents;
using Evdavik.Sim;
using Evdavik.DropZone;
using Evdavik.Destiny;
using Evdavik.Aggr;

namespace norlebex.Sanierung
{
    internal class SCCC : IResultItem
    {
        readonly SaniConditionCountCombo sccc;
        readonly int m_i, m_j;
        public SCCC(SaniConditionCountCombo ccc, int i, int j)
        {
            this.sccc = ccc;
            this.m_i = i;
            this.m_j = j;
        }
        #region IResultItem Members

        public void ProduceResult(ResultParam param)
        {
            // The integer count is cast to double before the division. For example, a cell count
            // of 25 over 1000 loops gives 0.025.
            param.results.CreateLikeliness(ResultName).Probability = (double)sccc.combos[m_i, m_j] / sccc.m_total;
        }

        public IResultName ResultName
        {
            get { return new ResultName("VW", m_i, m_j); }
        }
        #endregion
    }

    /// <summary>
    /// zählt Bedingung nur wenn insolvent wurde
    /// </summary>
    public class SaniConditionCountCombo : Effect, IAction
    {

        /// <summary>
        /// Indices run from 0 to years. Index years means the condition never held in that
        /// alternative.
        /// </summary>
        protected internal int[,] combos;
        protected int[] alternativen;
        protected string m_condition;
        protected Dictionary<int, ConditionCountFinalAction> m_threads;
        protected int m_lastyear;
        protected internal readonly int m_total;

        public SaniConditionCountCombo(string Condition, int years, int loops)
        {
            Name = "kombinierte Ausfallwahrscheinlichkeit";

            m_condition = Condition;
            // m_lastyear is the zero-based index of the final period, the point at which each loop
            // is tallied.
            m_lastyear = years - 1;
            // +1 wegen nicht ausgefallen!!!
            combos = new int[years + 1, years + 1];
            for (int i = 0; i <= years; i++)
            {
                for (int j = 0; j <= years; j++)
                {
                    combos[i, j] = 0;
                }
            }
            alternativen = new int[2];
            // Total number of loops, used as the denominator for every cell probability.
            m_total = loops;
            Rank = 800;

        }


        #region IAction Members

        Evdavik.Sim.ICompetence IAction.Competence
        {
            get { return Evdavik.Sim.Competence.Any; }
        }

        #endregion

        #region IManagedAspect Members

        public override void Initialize(Initializer ini)
        {
            base.Initialize(ini);
            if (ini.action == IniAction.AllInitialized && ini.alt == 1)
            {
                for (int i = 0; i < combos.GetLength(0); i++)
                {
                    for (int j = 0; j < combos.GetLength(1); j++)
                    {
                    }
                }
                 
            }
        }
        #endregion

        #region IAction Members

        /// <summary>
        /// Runs concurrently across threads. The lock also guards the per-thread state, which is
        /// selected for the calling thread before the per-loop bookkeeping.
        /// </summary>
        void IAction.Action(ActionParameter param)
        {
            lock (combos.SyncRoot)
            {
                // currentYear and alternativen are shared fields that are reassigned on every
                // call. Their values belong to the calling thread only while this lock is held.
                currentYear = m_buffers[param.simperiod];
                alternativen = m_alternativen[param.Thread];
                if (param.Period == 0)
                {
                    // Period 0 resets the slot to −1, meaning the condition has not held yet in
                    // this loop.
                    alternativen[param.alternative] = -1;
                }
                // Only the first period in which the condition holds is kept; later periods leave
                // the slot unchanged.
                if (alternativen[param.alternative] < 0 && currentYear.Complied)
                {
                    alternativen[param.alternative] = param.Period;
                }
                if (param.Period == m_lastyear && param.alternative == 1)
                {
                    if (alternativen[0] < 0)
                    {
                        // With years = 3, m_lastyear is 2, so an alternative that never defaulted
                        // is counted at index 3, the "not defaulted" row or column.
                        alternativen[0] = (m_lastyear+1);
                    }
                    if (alternativen[1] < 0)
                    {
                        alternativen[1] = (m_lastyear + 1);
                    }
                    combos[alternativen[0], alternativen[1]]++;
                }

            }
        }

        #endregion

        #region StageableAspect Members

        /// <summary>
        /// Every staged action is this same instance, so all threads share the dictionaries and the
        /// lock.
        /// </summary>
        public override IAction CreateStagedAction(ActionCreateParam param)
        {
            return this;
        }

        #endregion

        #region IAction Members

        /// <summary>
        /// Reads the condition's value for the current period, alternative and thread.
        /// </summary>
        protected IConditionValue currentYear;
        private readonly Dictionary<object, IConditionValue> m_buffers = new Dictionary<object, IConditionValue>();
        private readonly Dictionary<object, int[]> m_alternativen = new Dictionary<object, int[]>();
        void IAction.Initialize(ActionParameter param)
        {
            // The buffer is created outside the lock, but the dictionaries are written only inside
            // it.
            IConditionValue buffer = new ConditionValueBufferS(param.simperiod, m_condition, param.Thread);
            lock (combos.SyncRoot)
            {
                m_buffers[param.simperiod] = buffer;
                // Each thread gets its array once. The array is reused across loops and reset at
                // period 0.
                if (!m_alternativen.ContainsKey(param.Thread))
                {
                    m_alternativen[param.Thread] = new int[2];
                }
            }
        }

        #endregion

        #region Effect Members

        public override void Dump(IndentedTextWriter writer)
        {
            // Prints the condition whose pairwise default-period probabilities are counted.
            writer.WriteLine("Berechnet Wahrscheinlichkeiten für alle Kombinationen von W1,W2,W3, V1,V2,V3 für Ausfalltyp= {0}",
                m_condition);
        }
        #endregion
    }

}
