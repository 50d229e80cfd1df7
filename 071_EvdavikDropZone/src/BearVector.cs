/*
 * Reads per-loop values back from result targets. A Puller wraps the loop value source of a double
 * target. A CPuller wraps the single full-buffered condition item that is either the bool target
 * itself or found among its elements. Pull(loop) asks every wrapper, in the order they were added,
 * to refresh its Value for that loop index. The wrapper returned by Add is the handle a caller
 * keeps to read Value after each Pull.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.Contracts;
using System.Linq;

namespace Evdavik.DropZone
{
	public class BearVector
	{
		/// <summary>
		/// When built from arrays, the double wrappers come first and the conditions after them;
		/// Add appends, so Pull runs in construction order and then in Add order.
		/// </summary>
		readonly List<_uller> uller;

		public int Thread { get; set; }

		public BearVector(IValueTarget<double>[] targets, IValueTarget<bool>[] conditions)
			: this()
		{
			// A target without a loop value, or a condition without exactly one full-buffered
			// item, throws here, so construction fails as a whole.
			uller = (from x in targets select new Puller(x)).Concat<_uller>(from y in conditions select new CPuller(y)).ToList<_uller>();
		}

		public BearVector()
		{
			uller = new List<_uller>();
		}

		public Puller Add(IValueTarget<double> target)
		{
			Puller puller = new Puller(target);
			uller.Add(puller);
			return puller;
		}

		public CPuller Add(IValueTarget<bool> target)
		{
			CPuller cpuller = new CPuller(target);
			uller.Add(cpuller);
			return cpuller;
		}

		/// <summary>
		/// Values are only as fresh as the last call; reading Value for another loop needs another
		/// Pull first.
		/// </summary>
		public void Pull(int loop)
		{
			for (int index = 0; index < uller.Count; ++index)
			{
				uller[index].Pull(loop);
			}
		}

		public abstract class _uller
		{
			public abstract void Pull(int loop);

		}

		public abstract class _uller<T> : _uller
		{
			/// <summary>
			/// Holds the result of the most recent Pull, and default(T) (0 or false) before the
			/// first one.
			/// </summary>
			protected T m_value;

			public T Value => m_value;
		}

		public class Puller : _uller<double>
		{
			readonly ILoopValue<double> m_item;

			public Puller(IValueTarget<double> target)
			{
				// Failing at construction means a target without loop values is reported before
				// any loop is read.
				m_item = target.AsLoopValue ?? throw new InvalidOperationException("Target has no ILoopValue");
			}

			public override void Pull(int loop)
			{
				m_value = m_item.GetValue(loop);
			}
		}

		public class CPuller : _uller<bool>
		{
			readonly ConditionItemFullBuffered m_item;

			public CPuller(IValueTarget<bool> target)
			{
				// A full buffered item is taken as it is; a list must hold exactly one such element.
				ConditionItemFullBuffered item = target as ConditionItemFullBuffered;
				if (item == null)
				{
					int count = 0;
					foreach (IValueTarget<bool> element in target.Elements)
					{
						item = element as ConditionItemFullBuffered;

						if (item != null)
						{
							count++;
							// This is assigned on each match, and only a count of exactly one
							// passes the checks below, so m_item ends up as that single element.
							m_item = item;
						}
					}
					
					if (count == 0)
					{
						throw new InvalidOperationException("TargetConditionList has not FullBufferedItems for abortcondition");
					}
					if (count > 1)
					{
						throw new InvalidOperationException("TargetConditionList has more than one FullBufferedItems for abortcondition");
					}
				}
				else
				{
					// the target is the full buffered item itself (077 DropZoneExtension.ConditionItem hands it so)
					m_item = item;
				}
			}

			public override void Pull(int loop)
			{
				m_value = m_item.LoopValue(loop);
			}
		}
	}
}
