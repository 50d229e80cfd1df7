/*
 * Fans one stream of loop values out to several result targets that share a result name. Create
 * picks the container: a single target is returned as is, two targets get TargetList2 and more get
 * TargetList. When every target also accepts ranges, the range-capable variant is used instead.
 * Every push, abort, result production and extra invocation is forwarded to each member in order,
 * and required invocations are combined with bitwise OR. At most one member may also serve as the
 * ILoopValue from which loop values are read.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.DropZone
{
    [System.Diagnostics.DebuggerDisplay("TargetList Count={m_targets.Length} {ResultName}")]
    public class TargetList<T> : IValueTarget<T>
    {
        /// <summary>
        /// Calls reach members in array order, and the first member supplies the ResultName.
        /// </summary>
        IValueTarget<T>[] m_targets;   // muß mindestens eins enthalten!

        public IValueTarget<T>[] Elements { get { return m_targets; } }
        protected TargetList(params IValueTarget<T>[] targets)
        {  // hier kann sowohl ILoopValue<T> alsauch IValueRangeTarget<T> übergeben werden
            if(null==targets) throw new ArgumentNullException("targets");
            // Fewer than two targets are rejected; Create returns a lone target directly instead.
            if(targets.Length<=1)throw new System.InvalidOperationException("TargetList not useful, if only one Element");
            m_targets = targets;
            for (int a = 1; a < m_targets.Length; a++)
            {
                // All members must report the same result name as the first, since the list
                // exposes only that one.
                if(!m_targets[a].ResultName.Equals(m_targets[0].ResultName))
                {
                    throw new System.InvalidOperationException("Not all targets of TargetList have the same name");
                }
            }
            UpdateLoopValue();
        }
        void UpdateLoopValue()
        {
            // Finds the one member that is also an ILoopValue, if any; a second one throws, so
            // AsLoopValue is never ambiguous.
            m_loopValue = m_targets[0] as ILoopValue<T>;
            for (int a = 1; a < m_targets.Length; a++)
            {
                ILoopValue<T> other = m_targets[a] as ILoopValue<T>;
                if (null == other)
                {
                    continue;
                }
                if (null == m_loopValue)
                {
                    m_loopValue = other;
                }
                else
                {
                    throw new System.InvalidOperationException("More than one ILoopValue target");
                }
            }
        }

        ILoopValue<T> m_loopValue;

        public ILoopValue<T> AsLoopValue { get { return m_loopValue; } }
        public static IValueTarget<T> Create(params IValueTarget<T>[] targets)
        {
            if (null == targets) throw new ArgumentNullException("targets");
            if (targets.Length == 0) throw new ArgumentNullException("targets");
            // Range variants are chosen only if every target implements IValueRangeTarget, because
            // range pushes are forwarded to all members.
            bool allarerange = targets.All(x=>x is IValueRangeTarget<T>);
            switch (targets.Length)
            {
                case 1: return targets[0];
                case 2:
                    if (!allarerange)
                    {
                        return new TargetList2<T>(targets);
                    }
                    else
                    {
                        return new TargetRangeList2<T>(targets.Cast<IValueRangeTarget<T>>());
                    }
                default:
                    if (!allarerange)
                    {
                        return new TargetList<T>(targets);
                    }
                    else
                    {
                        return new TargetRangeList<T>(targets.Cast<IValueRangeTarget<T>>().ToArray());
                    }
            }
        }

        /// <summary>
        /// Swaps one member for several at the same position: [a, b, c] with b replaced by [x, y]
        /// becomes [a, x, y, c]. An unknown member throws, and the loop value is recomputed, which
        /// also throws if a second ILoopValue comes in.
        /// </summary>
        public void Replace(IValueTarget<T> one, IValueTarget<T>[] others)
        {
            List<IValueTarget<T>> l = new List<IValueTarget<T>>(m_targets);
            int ix = l.IndexOf(one);
            if (ix < 0)
            {
                throw new System.InvalidOperationException();
            }
            l.RemoveAt(ix);
            l.InsertRange(ix, others);
            m_targets = l.ToArray();
            UpdateLoopValue();
        }

        public void PushRegular(T newValue)
        {
            for (int a = 0; a < m_targets.Length; a++)
            {
                m_targets[a].PushRegular(newValue);
            }
        }

        public void PushAborted()
        {
            for (int a = 0; a < m_targets.Length; a++)
            {
                m_targets[a].PushAborted();
            }
        }
        public IResultName ResultName { get { return m_targets[0].ResultName; } }
        public void ProduceResult(ResultParam param)
        {
            for (int a = 0; a < m_targets.Length; a++)
            {
                m_targets[a].ProduceResult(param);
            }
        }

        public TargetInvocation RequiredInvocation
        {
            get
            {
                TargetInvocation res = TargetInvocation.ByValue;    // always
                for (int a = 0; a < m_targets.Length; a++)
                {
                    res |= m_targets[a].RequiredInvocation;
                }
                return res;
            }
        }

        public void ExtraInvocation(TargetInvocation action)
        {
            for (int a = 0; a < m_targets.Length; a++)
            {
                m_targets[a].ExtraInvocation(action);
            }
        }

        public long MemoryEstimation(bool actual, int loops)
        {
            // Four bytes per member reference, plus what every member reports.
            long res = m_targets.Length*4;
            for (int a = 0; a < m_targets.Length; a++)
            {
                res += m_targets[a].MemoryEstimation(actual, loops);
            }
            return res;
        }

    }

    public partial class TargetRangeList<T> : TargetList<T>, IValueRangeTarget<T>
    {

        /// <summary>
        /// Members seen as range targets; the range overloads below forward to these in order.
        /// </summary>
        readonly IValueRangeTarget<T>[] m_rtargets;

        #region IValueRangeTarget<double> Members
        public void PushRegular(int nCount, T repeatedValue)
        {
            for (int a = 0; a < m_rtargets.Length; a++)
            {
                m_rtargets[a].PushRegular(nCount, repeatedValue);
            }
        }

        public void PushRegular(T[] values)
        {
            for (int a = 0; a < m_rtargets.Length; a++)
            {
                m_rtargets[a].PushRegular(values);
            }
        }

        public void PushAborted(int nCount)
        {
            for (int a = 0; a < m_rtargets.Length; a++)
            {
                m_rtargets[a].PushAborted(nCount);
            }
        }
        #endregion
    }

    [System.Diagnostics.DebuggerDisplay("TargetList2 {ResultName}")]
    public class TargetList2<T> : IValueTarget<T>
    {
        readonly IValueTarget<T> t1;
        readonly IValueTarget<T> t2;

        readonly ILoopValue<T> loopValue;

        public TargetList2(IEnumerable<IValueTarget<T>> t)
        {
            // Walks the sequence once to take exactly two members; zero, one, or three or more end
            // in the exception below.
            IEnumerator<IValueTarget<T>> it = t.GetEnumerator();
            if (it.MoveNext())
            {
                t1 = it.Current;
                if (it.MoveNext())
                {
                    t2 = it.Current;
                    if (!it.MoveNext())
                    {
                        // Same rule as TargetList: only one of the two may be an ILoopValue.
                        loopValue = t1 as ILoopValue<T>;
                        ILoopValue<T> l2 = t2 as ILoopValue<T>;
                        if(null!=l2)
                        {
                            if (null != loopValue)
                            {
                                throw new System.InvalidOperationException("More than one ILoopValue target");
                            }
                            loopValue = l2;
                        }
                        return;
                    }
                }
            }
            throw new System.InvalidOperationException("collection has not 2 elements");
        }

        public IValueTarget<T>[] Elements { get { return new IValueTarget<T>[] { t1, t2 }; } }

        public ILoopValue<T> AsLoopValue { get { return loopValue; } }

        public void PushRegular(T newValue)
        {
            t1.PushRegular(newValue);
            t2.PushRegular(newValue);
        }

        public void PushAborted()
        {
            t1.PushAborted();
            t2.PushAborted();
        }

        public IResultName ResultName { get { return t1.ResultName; } }
        public void ProduceResult(ResultParam param)
        {
            t1.ProduceResult(param);
            t2.ProduceResult(param);
        }

        /// <summary>
        /// ByValue is always included, plus whatever either member needs.
        /// </summary>
        public TargetInvocation RequiredInvocation { get { return TargetInvocation.ByValue | t1.RequiredInvocation | t2.RequiredInvocation; } }

        public void ExtraInvocation(TargetInvocation action)
        {
            t1.ExtraInvocation(action);
            t2.ExtraInvocation(action);
        }

        public long MemoryEstimation(bool actual, int loops)
        {
            // Eight bytes for the two references, plus both members' estimates.
            return 8+t1.MemoryEstimation(actual, loops)+t2.MemoryEstimation(actual, loops);
        }
    }

    public class TargetRangeList2<T> : TargetList2<T>, IValueRangeTarget<T>
    {
        readonly IValueRangeTarget<T> r1;
        readonly IValueRangeTarget<T> r2;
        public TargetRangeList2(IEnumerable<IValueRangeTarget<T>> t):base(t)
        {
            // The sequence is enumerated again after the base constructor did so, so it must yield
            // the same two items both times.
            IEnumerator<IValueRangeTarget<T>> it = t.GetEnumerator();
            if(it.MoveNext())
            {
                r1=it.Current;
                if(it.MoveNext())
                {
                    r2=it.Current;
                    if(!it.MoveNext())
                    {
                        return;
                    }
                }
            }
            throw new System.InvalidOperationException("collection has not 2 elements");
        }

        #region IValueRangeTarget<double> Members

        /// <summary>
        /// Range pushes go to both members, r1 first and then r2.
        /// </summary>
        public void PushRegular(int nCount, T repeatedValue)
        {
            r1.PushRegular(nCount, repeatedValue);
            r2.PushRegular(nCount, repeatedValue);
        }

        public void PushRegular(T[] values)
        {
            r1.PushRegular(values);
            r2.PushRegular(values);
        }

        public void PushAborted(int nCount)
        {
            r1.PushAborted(nCount);
            r2.PushAborted(nCount);
        }
        #endregion
    }
}
