/*
 * Runs simulation loops one after another on the calling thread, and stops early once a condition
 * holds for a chosen alternative and year. ConditionalLoopCounter takes its ThreadLoop through
 * Loop and refuses multi-threaded dispatch. RunSingleThread checks Condition after each loop. The
 * condition classes form a tree: LoopCondition compares one named value with a number, and
 * AndCondition and OrCondition combine member conditions.
 */
using System;

using Evdavik.Aggr;
using Evdavik.Threading;
// using norlebex.uprofil.data.Data;
using Evdavik.Sim;
using Evdavik.Properties;

namespace norlebex.Risiken
{
    public class ConditionalLoopCounter : JobIterator
    {

        int m_nextloop;
        int m_loopcount;
        bool m_finished;
        bool m_started;
        private ThreadLoop m_loop;
        JobLoop m_job;

        public ConditionalLoopCounter(int loopcount)
        {
            m_nextloop = 0;
            m_loopcount = loopcount;

            m_finished = false;
            m_started = false;

        }
        public ThreadLoop Loop
        {
            get
            {
                return m_loop;
            }
            set
            {
                if (m_started)
                    throw new InvalidOperationException("cannot modify after start");
                m_loop = value;
                m_job = new JobLoop(value);
            }
        }

        public override void StartIteration()
        {
            
            // Loop must be assigned before iteration starts; StartIteration checks only this and
            // does nothing else.
            if (m_loop == null)
                throw new InvalidOperationException("Loop not set");
        }

        public int ConditionYear
        {
            get;
            set;
        }
        public int ConditionAlternative
        {
            get;
            set;
        }
        public CCondition Condition
        {
            get;
            set;
        }

        public override int CurrentLoop
        {
            get
            {
                // m_nextloop is one past the loop being run, so this is the current loop's index:
                // -1 before any run, and 2 while RunSingleThread is on i = 2.
                return m_nextloop - 1;
            }
        }

        public override int TotalLoops
        {
            get
            {
                return m_loopcount;
            }
        }

        public override IJob GetNextLoop(SystemThread caller)
        {
            // Loops run only through RunSingleThread, so handing out per-thread jobs is refused.
            throw new NotSupportedException("should run single thread");
        }
        public override void RunSingleThread(TerminationManager manager) {
            ThreadLoop tl = m_loop;
            for(int i =0; i<m_loopcount;i++)
            {
                // Set before RunLoop, so CurrentLoop already reports i while that loop runs.
                m_nextloop = i + 1;
                tl.RunLoop(i);
                // Condition must be set. After each loop it is checked against period
                // ConditionYear of alternative ConditionAlternative. When m_loopcount is positive
                // at least one loop runs, and the remaining loops are skipped once the check
                // holds.
                if (Condition.Check(tl[ConditionAlternative].simperiods[ConditionYear]))
                {
                    m_finished = true;
                    break;
                }
            }
        }

    }
    public class LoopCondition : CCondition
    {
        public string position;
        public ConditionOperator coperator;
        public double operand;
        public override bool Check(PropertyProvider p)
        {
            // Reads the value named by position from the provider and compares it with operand;
            // any operator other than Equal, Greater or Smaller yields false.
            switch (this.coperator)
            {
                case ConditionOperator.Equal:
                    return (p[this.position] == this.operand);


                case ConditionOperator.Greater:
                    return (p[this.position] > this.operand);


                case ConditionOperator.Smaller:
                    return (p[this.position] < this.operand);


                default:
                    return false;
            }
        } 

    }

    public class AndCondition : CCondition
    {
        public CCondition[] members;
        public override bool Check(PropertyProvider p)
        {
            // Stops at the first failing member; an empty members array gives true.
            for (int i = 0; i < this.members.Length; ++i)
                if (!this.members[i].Check(p))
                    return false;
            return true;
        } 

    }
    public class OrCondition : CCondition
    {
        public CCondition[] members;
        public override bool Check(PropertyProvider p)
        {
            // Stops at the first member that holds; an empty members array gives false.
            for (int i = 0; i < this.members.Length; ++i)
                if (this.members[i].Check(p))
                    return true;
            return false;
        }
    }
}
