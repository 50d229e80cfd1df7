/*
 * Collects one thread's results for a loop before they reach the targets. Callers set each pusher
 * either to a regular value or to aborted. Push later runs every deferred pusher in order, calling
 * the target's PushRegular or PushAborted. Double pushers can be found by index and by result
 * name, conditions only by name, and more deferred pushers can be appended with Add. Each pusher
 * keeps its last chosen action, so every pusher must be set once before the first Push, and one
 * not set again is pushed as before.
 */
using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;

namespace Evdavik.DropZone
{
	public class DropVector
	{
		readonly Pusher<double>[] pusher;

		/// <summary>
		/// Both dictionaries use the comparer passed in, and a duplicate result name among targets
		/// or among conditions throws in the constructor.
		/// </summary>
		readonly Dictionary<IResultName, Pusher<double>> pdict;
		readonly Dictionary<IResultName, CPusher> cdict;

		readonly List<IDeferredPusher> deferred;

		public int Thread { get; }
		
		/// <summary>
		/// Counts all deferred pushers, including conditions and ones added later; DropZone.Drop
		/// skips a vector whose Length is zero.
		/// </summary>
		public int Length => deferred.Count;
		
		public DropVector(IValueTarget<double>[] targets, IValueTarget<bool>[] conditions, IEqualityComparer<IResultName> comparer, int thread)
		{
			this.Thread = thread;
			this.pusher = targets.Select(x => new Pusher<double>(x)).ToArray();
			this.pdict = new Dictionary<IResultName, Pusher<double>>(targets.Length, comparer);
			for (int i = 0; i < this.pusher.Length; i++)
			{
				this.pdict.Add(targets[i].ResultName, this.pusher[i]);
			}

			var cpusher = conditions.Select(x => new CPusher(x)).ToArray();
			this.cdict = new Dictionary<IResultName, CPusher>(cpusher.Length, comparer);
			for (int i = 0; i < cpusher.Length; i++)
			{
				this.cdict.Add(conditions[i].ResultName, cpusher[i]);
			}

			// Push order is the double pushers in target order, then the conditions in the
			// dictionary's value order, then anything added with Add.
			deferred = this.pusher.Cast<IDeferredPusher>().Concat(this.cdict.Values).ToList();
		}

		public void Add(IDeferredPusher pusher)
		{
			if (pusher == null) throw new ArgumentNullException(nameof(pusher));
			this.deferred.Add(pusher);
		}

		public Pusher<double> this[IResultName name] => pdict.TryGetValue(name, out var result) ? result : null;

		public CPusher Condition(IResultName name) => cdict.TryGetValue(name, out var result) ? result : null;

		/// <summary>
		/// index is the position in the targets array given to the constructor.
		/// </summary>
		public void DropRegular(int index, double value)
		{
			this.pusher[index].SetRegular(value);
		}

		public void DropAborted(int index)
		{
			this.pusher[index].SetAborted();
		}
		
		internal void Push()
		{
			for (int i = 0; i < deferred.Count; i++)
			{
				deferred[i].PushToTarget();
			}
		}

		public delegate void pfunc();

		public abstract class _usher : IDeferredPusher
		{
			/// <summary>
			/// m_current is the action PushToTarget runs, and SetRegular and SetAborted switch it
			/// between the two delegates bound in Pusher's constructor.
			/// </summary>
			protected pfunc m_current;
			protected pfunc m_regular;
			protected pfunc m_abort;

			public void PushToTarget()
			{
				m_current();
			}
		}

		public abstract class __usher<T> : _usher
		{
			protected T newvalue;

			public void SetRegular(T newvalue)
			{
				// The value is only stored here and reaches the target on PushToTarget.
				this.newvalue = newvalue;
				this.m_current = this.m_regular;
			}
			public void SetAborted()
			{
				this.m_current = this.m_abort;
			}
		}

		public class GroupPusher<T> : IDeferredPusher
		{
			readonly IValueTarget<T>[] m_targets;
			readonly T[] m_values;

			/// <summary>
			/// A single flag decides for the whole group: either every target is pushed as aborted
			/// or every one gets its regular value.
			/// </summary>
			bool m_aborted;

			public GroupPusher(IValueTarget<T>[] targets)
			{
				m_targets = targets;
				m_values = new T[targets.Length];
			}

			public void SetRegular()
			{
				m_aborted = false;
			}

			public void SetAborted()
			{
				m_aborted = true;
			}

			public void PushToTarget()
			{
				if (m_aborted)
				{
					for (int index = 0; index < m_targets.Length; index++)
					{
						m_targets[index].PushAborted();
					}

					return;
				}

				for (int index = 0; index < m_targets.Length; index++)
				{
					m_targets[index].PushRegular(m_values[index]);
				}
			}
		}

		public class Pusher<T> : __usher<T>
		{
			protected readonly IValueTarget<T> m_target;

			internal Pusher(IValueTarget<T> target)
			{
				m_target = target;
				m_abort = PushAborted;
				m_regular = PushRegular;
			}

			public override string ToString()
			{
				return $"Pusher {m_target.ResultName} Value ={newvalue}";
			}

			void PushRegular() => m_target.PushRegular(newvalue);

			void PushAborted() => m_target.PushAborted();

			public IValueTarget<T> Target => m_target;
		}

		public interface IDeferredPusher
		{
			void PushToTarget();
		}

		public sealed class CPusher : Pusher<bool>, IConditionValue
		{
			internal CPusher(IValueTarget<bool> target) : base(target)
			{ }

			/// <summary>
			/// Returns the value last set by SetRegular; SetAborted leaves that value in place.
			/// </summary>
			public bool Complied => newvalue;
		}
	}
}
