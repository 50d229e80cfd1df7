// using Evdavik.DropZone.TargetExtension;  (nothing used from it)

using System;
using System.Linq;
using System.Collections.Generic;

namespace Evdavik.DropZone
{
	public class DropZone
	{
		/// <summary>
		/// The row definition comes from the factory, so it is null until TargetFactory is set, and
		/// CreateBuf throws in that case.
		/// </summary>
		private IBufRowDefinition m_def => TargetFactory?.BufRowDefinition;

		protected IValueTarget<double>[] m_target;
		protected ITarget[] m_BeforeSequence, m_AfterSequence;
		protected IValueTarget<bool>[] m_conditions;

		protected readonly int m_loops;

		protected readonly SimOptions m_options;

		protected readonly List<IResultDefinition<double>> m_fields;
		protected readonly List<IResultDefinition<bool>> m_cfields;
		/// <summary>
		/// Guards double fields against duplicate result names; condition fields are added to
		/// m_cfields without this check.
		/// </summary>
		protected readonly HashSet<IResultName> m_names;

		private ILoopBuf m_buf;

		/// <summary>
		/// Serializes Drop, so only one thread's DropVector is pushed into the shared targets at a
		/// time.
		/// </summary>
		private readonly object m_syncRoot;

		private readonly List<IResultItem> m_postSimulationResults;
		public IReadOnlyList<IResultItem> PostSimulationResults => m_postSimulationResults;

		public IFinalRequestedNiveaus Niveaus { get; set; }

		public Problems Problems { get; set; }

		public ITargetFactory TargetFactory { get; set; }

		/// <summary>
		/// Counts only the per-loop value targets, leaving out post-simulation results and
		/// conditions.
		/// </summary>
		public int RowLength => m_target.Length;

		public IEnumerable<IResultDefinition<double>> Fields => m_fields;

		public DropZone(Int32 loops, SimOptions options)
		{
			m_syncRoot = new object();
			m_fields = new List<IResultDefinition<Double>>();
			m_cfields = new List<IResultDefinition<Boolean>>();
			m_names = new HashSet<IResultName>();
			
			m_loops = loops;
			m_options = options;

			m_postSimulationResults = new List<IResultItem>();
		}

		public SimOptions Options => m_options;

		public void AddPostSimulationResult(IResultItem item)
		{
			m_postSimulationResults.Add(item);
		}

		#region Add Fields
		public void AddObservation(IResultDefinition<Double> def)
		{
			// A duplicate name throws, because the name later keys target lookups and the
			// DropVector dictionaries.
			if (m_names.Contains(def.Field.ResultName))
				throw new InvalidOperationException($"double field name for {def.Field.ResultName}");
			m_names.Add(def.Field.ResultName);
			m_fields.Add(def);
		}

		public void AddObservation(IResultDefinition<bool> field)
		{
			m_cfields.Add(field);
		}
		#endregion
		#region Create Targets

		protected virtual void CreateBuf()
		{
			if (m_def == null)
				throw new InvalidOperationException();
			// SingleBuffer takes precedence. Without it, a missing AllowFileBuffer gives a double
			// table in memory, and only AllowFileBuffer without SingleBuffer gives a temporary
			// file.
			if ((m_options & SimOptions.SingleBuffer) == SimOptions.SingleBuffer)
			{
				m_buf = new BufSingleTable(m_loops, m_def);
				return;
			}

			if ((m_options & SimOptions.AllowFileBuffer) == 0)
			{
				m_buf = new BufDoubleTable(m_loops, m_def);
				return;
			}

			m_buf = new BufFile(m_loops, m_def);
		}

		public bool Initialized => m_target != null;

		/// <summary>
		/// Collect all fields from the TargetFactory into field Array for quickly propagate vaues to the entire recipient.
		/// </summary>
		public void Initialize()
		{
			// If none was assigned beforehand, a factory is built here from Niveaus, the loop
			// count and the options.
			if (TargetFactory == null)
				TargetFactory = new TargetFactory(Niveaus, m_loops, m_options);

			List<IValueTarget<Double>> list = new List<IValueTarget<Double>>();

			foreach (IResultDefinition<Double> field in m_fields)
			{
				// The field must be a ResultField for this flag check to work.
				if ((field.Field as ResultField).Results.HasFlag(ResultType.CustomTargetOnly))
				{
					if (field.Field.CustomTargets == null)
						throw new ArgumentNullException("customTarget is null, but 'CustomTargetOnly' is enforced");
					if (!field.Field.CustomTargets.Any())
						throw new ArgumentNullException("customTarget is empty, but 'CustomTargetOnly' is enforced");
					// Custom-only fields bypass the factory and push straight into their custom
					// targets through one TargetList.
					list.Add(TargetList<Double>.Create(field.Field.CustomTargets.ToArray()));
					continue;
				}


				IResultItem produce = TargetFactory.Produce(field);
				// Only value targets not marked Common are pushed each loop; every other produced
				// item is kept as a post-simulation result.
				if (produce is IValueTarget<double> value && !field.Computation.HasFlag(ResultComputation.Common))
				{
					list.Add(value);
				}
				else
				{
					m_postSimulationResults.Add(produce);
				}
			}

			List<IValueTarget<bool>> clist = new List<IValueTarget<bool>>();

			foreach (IResultDefinition<bool> field in m_cfields)
			{
				var t = TargetFactory.Produce(field) as IValueTarget<bool>;
				clist.Add(t);
			}
			m_conditions = clist.ToArray();

			m_target = list.ToArray();

			// Targets that need hooks around each push are selected here, and ReplaceTarget
			// rebuilds the same two lists.
			m_BeforeSequence = (from x in list where x.RequiredInvocation.HasFlag(TargetInvocation.BeforeSequence) select (ITarget)x).ToArray();
			m_AfterSequence = (from x in list where x.RequiredInvocation.HasFlag(TargetInvocation.AfterSequence) select (ITarget)x).ToArray();

			// The buffer is created last, after TargetFactory is sure to exist, because m_def
			// reads its row definition.
			CreateBuf();
		}

		#endregion

		public IEnumerable<IResultItem> GetResultItems()
		{
			// The order is per-loop targets, then post-simulation results, then conditions.
			return m_target.Cast<IResultItem>().Concat(PostSimulationResults).Concat(m_conditions);
		}

		public IValueTarget<double> this[IResultName name] => m_target.FirstOrDefault(x => x.ResultName.Equals(name));

		public IValueTarget<bool> Condition(IResultName name) => m_conditions.FirstOrDefault(x => x.ResultName.Equals(name));

		#region obsolete find method

		/// <summary>
		/// Find the index of a result by name
		/// </summary>
		/// <returns>Index of the result or -1 if not found</returns>
		public int FindResult(IResultName name)
		{
			for (int index = 0; index < m_target.Length; index++)
				if (m_target[index].ResultName.Equals(name))
					return index;
			return -1;
		}

		/// <summary>
		/// Find a result target by name
		/// </summary>
		/// <returns>result target or null</returns>
		public IValueTarget<Double> GetResult(IResultName name)
		{
			for (int index = 0; index < m_target.Length; index++)
				if (m_target[index].ResultName.Equals(name))
					return m_target[index];
			return null;
		}

		/// <summary>
		/// Find a post simulation result target by name.
		/// </summary>
		public IResultItem FindPostSimulationResult(IResultName name)
		{
			for (int index = 0; index < m_postSimulationResults.Count; index++)
				if (m_postSimulationResults[index]?.ResultName?.Equals(name) == true)
					return m_postSimulationResults[index];
			return null;
		}
		#endregion

		/// <summary>
		/// Requires Initialize first. Each thread gets its own DropVector, because the pushers hold
		/// per-loop state.
		/// </summary>
		public DropVector CreateDropVector(int thread, IEqualityComparer<IResultName> comparer)
		{
			if (m_target == null || m_conditions == null)
				throw new NotSupportedException("DropZone not initialized");

			return new DropVector(m_target, m_conditions, comparer, thread);
		}

		public void BeforeDrop()
		{
			for (int i = 0; i < m_BeforeSequence.Length; i++)
			{
				m_BeforeSequence[i].ExtraInvocation(TargetInvocation.BeforeSequence);
			}
		}

		/// <summary>
		/// An empty vector returns without taking the lock. Under the lock, the before hooks, the
		/// deferred pushes and the after hooks run as one unit, so work from different threads
		/// never interleaves.
		/// </summary>
		public void Drop(DropVector data)
		{
			if (data.Length <= 0)
				return;

			lock (m_syncRoot)
			{
				BeforeDrop();

				data.Push();

				AfterDrop();
			}
		}

		public IValueTarget<double> TargetOfDouble(IResultName name, IEqualityComparer<IResultName> comparer)
		{
			// Falls back to post-simulation results matched with the given comparer, keeping only
			// those that are double value targets.
			return this[name] ?? PostSimulationResults.Where(x => x.ResultName != null && comparer.Equals(x.ResultName, name)).OfType<IValueTarget<double>>().FirstOrDefault();
		}

		public void AfterDrop()
		{
			for (int i = 0; i < m_AfterSequence.Length; i++)
			{
				m_AfterSequence[i].ExtraInvocation(TargetInvocation.AfterSequence);
			}
		}

		public void CloseWriting()
		{
			// For the file buffer this throws unless exactly Loops rows were added.
			m_buf.CloseWriting();
		}

		public void Dispose()
		{
			// For the file buffer this closes the stream, which deletes the temporary file.
			m_buf.Dispose();
			m_buf = null;
		}

		internal void ReplaceTarget(IResultName name, IValueTarget<double> one, IValueTarget<double>[] other)
		{
			if (other == null) throw new ArgumentNullException();
			if (other.Length == 0) throw new InvalidOperationException();

			// Two cases are handled. If the named top-level target is one, it is spliced out and
			// other takes its place: targets A, B, C with B replaced by X, Y give A, X, Y, C. If
			// the named target is a TargetList, one is replaced inside that list.
			var originalTarget = this[name];
			if (ReferenceEquals(originalTarget, one))
			{
				var targetList = new List<IValueTarget<double>>(m_target);
				int index = targetList.IndexOf(one);
				if (index < 0) throw new InvalidOperationException();
				targetList.RemoveAt(index);
				targetList.InsertRange(index, other);

				m_target = targetList.ToArray();
				m_BeforeSequence = (from x in targetList where x.RequiredInvocation.HasFlag(TargetInvocation.BeforeSequence) select (ITarget)x).ToArray();
				m_AfterSequence = (from x in targetList where x.RequiredInvocation.HasFlag(TargetInvocation.AfterSequence) select (ITarget)x).ToArray();
				return;
			}

			if (originalTarget is TargetList<double> targetField)
			{
				targetField.Replace(one, other);
				return;
			}

			// Every other case throws, carrying the name.
			throw new KeyNotFoundException(name.ToString());
		}
	}
}
