/*
 * Combines several value targets sharing one result name into one target that forwards every push,
 * abort, result request and invocation to each member in order. TargetList.Create picks the type:
 * one target is returned as is, two get the fixed-field TargetList2, more get the array-backed
 * TargetList, and when every target also handles ranges the range variants are used so block
 * pushes are forwarded too. Invocation flags are merged by bitwise OR over all members, and memory
 * estimates add a per-reference cost to the members' own estimates.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using Evdavik.Algebra;
using System.Diagnostics.Contracts;
using Evdavik.Numerics;

namespace Evdavik.DropZone.Shared
{
	#region TargetList

	[DebuggerDisplay("TargetList Count={m_targets.Length} {ResultName}")]
	public class TargetList<T> : IValueTarget<T>
	{
		IValueTarget<T>[] m_targets;

		/// <summary>
		/// Requires at least two targets, all with the ResultName of the first; Create handles the
		/// single-target case.
		/// </summary>
		protected TargetList(params IValueTarget<T>[] targets)
		{
			if (targets == null) throw new ArgumentNullException("targets");
			if (targets.Length <= 1) throw new InvalidOperationException("TargetList not useful, if only one Element");
			m_targets = targets;

			for (int i = 1; i < m_targets.Length; i++)
				if(!m_targets[i].ResultName.Equals(m_targets[0].ResultName))
					throw new InvalidOperationException("Not all targets of TargetList have the same name");

		}

		public static IValueTarget<T> Create(params IValueTarget<T>[] targets)
		{
			if(targets == null) throw new ArgumentNullException("targets");
			// An empty array is rejected like null.
			if(targets.Length == 0) throw new ArgumentNullException("targets");

			switch(targets.Length)
			{
				case 1:
					return targets[0];
				case 2:
					// Range variants are chosen only when every target is an IValueRangeTarget, so
					// range pushes reach all members.
					if(!targets.All(x=>x is IValueRangeTarget<T>))
						return new TargetList2<T>(targets);
					else
						return new TargetRangeList2<T>(targets.Cast<IValueRangeTarget<T>>().ToArray());
				default:
					if(!targets.All(x => x is IValueRangeTarget<T>))
						return new TargetList<T>(targets);
					else
						return new TargetRangeList<T>(targets.Cast<IValueRangeTarget<T>>().ToArray());
			}
		}

		public IValueTarget<T>[] Elements { get { return m_targets; } }

		/// <summary>
		/// Replaces one element by others at its position, e.g. [a,b,c] with b replaced by [x,y]
		/// gives [a,x,y,c]; throws if one is not contained.
		/// </summary>
		public void Replace(IValueTarget<T> one, IValueTarget<T>[] others)
		{
			List<IValueTarget<T>> list = new List<IValueTarget<T>>(m_targets);
			int index = list.IndexOf(one);
			if (index < 0) throw new InvalidOperationException();

			list.RemoveAt(index);
			list.InsertRange(index, others);
			m_targets = list.ToArray();

		}

		#region IValueTarget<T> Members

		public void PushRegular(T newValue)
		{
			// Members receive each value in array order.
			for (int i = 0; i < m_targets.Length; i++)
				m_targets[i].PushRegular(newValue);
		}

		#endregion

		#region ITarget Members

		public void PushAborted()
		{
			for (int i = 0; i < m_targets.Length; i++)
				m_targets[i].PushAborted();
		}

		#endregion

		#region IResultItem Members

		public IResultName ResultName { get { return m_targets[0].ResultName; } }

		public void ProduceResult(ResultParam param)
		{
			for (int i = 0; i < m_targets.Length; i++)
				m_targets[i].ProduceResult(param);
		}


		public TargetInvocation RequiredInvocation
		{
			get { 
				// Starting from ByValue, each member's flags are ORed in, so the list requests
				// every invocation any member needs.
				TargetInvocation res = TargetInvocation.ByValue;
				for (int i = 0; i < m_targets.Length; i++) res = res | m_targets[i].RequiredInvocation;
				return res;
			}
		}

		#endregion

		public ILoopValue<T> AsLoopValue
		{
			get { throw new NotImplementedException(); }
		}

		public void ExtraInvocation(TargetInvocation action)
		{
			for (int i = 0; i < m_targets.Length; i++)
				m_targets[i].ExtraInvocation(action);

		}

		public long MemoryEstimation(bool actual, int loops)
		{
			// Four per stored reference plus each member's estimate.
			long res = m_targets.Length * 4;
			for (int i = 0; i < m_targets.Length; i++)
				res += m_targets[i].MemoryEstimation(actual, loops);
			return res;
		}
	}
	#endregion

	#region TargetRangeList
	public partial class TargetRangeList<T> : TargetList<T>, IValueRangeTarget<T>
	{
		readonly IValueRangeTarget<T>[] m_rtargets;

		#region IValueRangeTarget<T> Members

		/// <summary>
		/// Range pushes go to m_rtargets, each in array order.
		/// </summary>
		public void PushRegular(int nCount, T repeatedValue)
		{
			for (int i = 0; i < m_rtargets.Length; i++)
				m_rtargets[i].PushRegular(nCount, repeatedValue);
		}

		public void PushRegular(T[] values)
		{
			for (int i = 0; i < m_rtargets.Length; i++)
				m_rtargets[i].PushRegular(values);
		}

		public void PushAborted(int nCount)
		{
			for (int i = 0; i < m_rtargets.Length; i++)
				m_rtargets[i].PushAborted(nCount);
		}

		#endregion
	}
	#endregion
	#region TargetList2
	[DebuggerDisplay("TargetList2 {ResultName}")]
	public class TargetList2<T> : IValueTarget<T>
	{
		readonly IValueTarget<T> t1;
		readonly IValueTarget<T> t2;

		public TargetList2(IValueTarget<T>[] t)
		{
			if (t.Length != 2) throw new InvalidOperationException();
			t1 = t[0];
			t2 = t[1];
		}
		#region IValueTarget<T> Members

		public IValueTarget<T>[] Elements
		{
			// Returns a new array on each call, whereas TargetList.Elements returns its live
			// array.
			get { return new IValueTarget<T>[] { t1, t2 }; }
		}

		public void PushRegular(T newValue)
		{
			t1.PushRegular(newValue);
			t2.PushRegular(newValue);
		}

		#endregion

		#region ITarget Members

		public void PushAborted()
		{
			t1.PushAborted();
			t2.PushAborted();
		}

		#endregion

		#region IResultItem Members

		public IResultName ResultName { get { return t1.ResultName; } }

		public void ProduceResult(ResultParam param)
		{
			t1.ProduceResult(param);
			t2.ProduceResult(param);
		}

		public TargetInvocation RequiredInvocation
		{
			get { return TargetInvocation.ByValue | t1.RequiredInvocation | t2.RequiredInvocation; }
		}
		#endregion

		public ILoopValue<T> AsLoopValue
		{
			get { throw new NotImplementedException(); }
		}

		public void ExtraInvocation(TargetInvocation action)
		{
			t1.ExtraInvocation(action);
			t2.ExtraInvocation(action);

		}

		public long MemoryEstimation(bool actual, int loops)
		{
			// Eight for the two references plus both members' estimates.
			long res = 8;
			res += t1.MemoryEstimation(actual, loops);
			res += t2.MemoryEstimation(actual, loops);
			return res;
		}
	}
	#endregion

	#region TargetRangeList2
	public partial class TargetRangeList2<T> : TargetList2<T>, IValueRangeTarget<T>
	{
		readonly IValueRangeTarget<T> r1;
		readonly IValueRangeTarget<T> r2;

		#region IValueRangeTarget<T> Members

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
	#endregion
}
