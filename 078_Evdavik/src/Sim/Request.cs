/*
 * Collects named boolean conditions for one period and alternative before a run. It also holds a
 * value source that reads a template field and a loss distribution defined by quantile points.
 * ConditionInitializer keeps its conditions in a case-insensitive table keyed by source name. Each
 * mutating call checks the lock first, so after Lock only lookups and enumeration work.
 * ValueSource must be initialized before GetValue is called.
 */
using System;
using System.Collections.Generic;
using System.Linq;



using Evdavik.Algebra.Optimization;
using Evdavik.DropZone;
using Evdavik.Properties;
using Evdavik.Sim;

namespace Evdavik.Sim
{
	public class ConditionInitializer : IRequestInitializer
	{
		protected Dictionary<string, ConditionRequest> m_table;
		bool m_locked;

		public ICompetence Competence { get; }

		public ConditionInitializer(int period, int alternative)
		{
			m_table = new Dictionary<string, ConditionRequest>(StringComparer.OrdinalIgnoreCase);
			Competence = new Competence(period, alternative);
		}

		public void Lock()
		{
			this.m_locked = true;
		}

		void LockCheck()
		{
			if (m_locked)
			{
				throw new InvalidOperationException("ResultInitializer is already locked (transformed to a ResultTechnique)");
			}
		}

		/// <summary>
		/// Returns null for an unknown name rather than throwing.
		/// </summary>
		public ConditionRequest this[string name]
		{
			get
			{
				ConditionRequest res;
				if (!m_table.TryGetValue(name, out res))
				{
					return null;
				}
				return res;
			}
		}

		IRequest IRequestInitializer.this[string name] => this[name];

		public void AddCondition(IValueSource<bool> s)
		{
			LockCheck();
			if (s == null)
			{
				throw new ArgumentException("AddCondition:s==null");
			}
			if (string.IsNullOrEmpty(s.Name))
			{
				throw new ArgumentException("AddCondition:s.Name==null");
			}
			if (m_table.ContainsKey(s.Name))
			{
				throw new ArgumentException("AddCondition: a Condition with name " + s.Name + " already exists");
			}
			// The new request wraps the source and shares this initializer's Competence.
			m_table.Add(s.Name, new ConditionRequest(s.Name, this.Competence) { Source = s });
		}

		/// <summary>
		/// Accepts a ready-made request and keys it by its source's name, not by any name of its
		/// own.
		/// </summary>
		public void AddCondition(ConditionRequest s)
		{
			LockCheck();
			if (s == null)
			{
				throw new ArgumentException("AddCondition:s==null");
			}
			if (s.Source == null)
			{
				throw new ArgumentException("AddCondition:s==null");
			}
			if (string.IsNullOrEmpty(s.Source.Name))
			{
				throw new ArgumentException("AddCondition:s.Name==null");
			}
			if (m_table.ContainsKey(s.Source.Name))
			{
				throw new ArgumentException("AddCondition: a Condition with name " + s.Source.Name + " already exists");
			}
			m_table.Add(s.Source.Name, s);
		}

		public void AddCondition(IValueSource<bool> s, IValueTarget<bool> t)
		{
			LockCheck();
			if (s == null)
			{
				throw new ArgumentException("AddCondition:s==null");
			}
			if (string.IsNullOrEmpty(s.Name))
			{
				throw new ArgumentException("AddCondition:s.Name==null");
			}
			if (m_table.ContainsKey(s.Name))
			{
				throw new ArgumentException("AddCondition: a Condition with name " + s.Name + " already exists");
			}
			var c = new ConditionRequest(s.Name, this.Competence) { Source = s };
			// The target is attached before the request is stored, so a duplicate name throws
			// before anything is added.
			c.Field.AddTarget(t);
			m_table.Add(s.Name, c);
		}

		public void AddTarget(string sourcename, IValueTarget<bool> t)
		{
			LockCheck();
			ConditionRequest c;
			if (m_table.TryGetValue(sourcename, out c))
			{
				c.Field.AddTarget(t);
			}
			else
			{
				throw new ArgumentException("Source " + sourcename + " not found");
			}
		}

		/// <summary>
		/// Unlike the indexer, this throws KeyNotFoundException for an unknown name. It returns the
		/// field's own target list rather than a copy.
		/// </summary>
		public IList<IValueTarget<bool>> TargetsFor(string sourcename)
		{
			var t = m_table[sourcename];
			return t.Field.customTarget;
		}

		public IEnumerable<ConditionRequest> Requests => m_table.Values;

		IEnumerable<IRequest> IRequestInitializer.Requests => m_table.Values;

		public int Length => m_table.Count;

		public IEnumerable<IValueSource<bool>> Conditions => m_table.Values.Select(x => x.Source);

		/// <summary>
		/// rückgabe null wenn nicht gefunden
		/// </summary>
		public IValueSource<bool> FindConditionSource(string name)
		{
			ConditionRequest existing;
			if (m_table.TryGetValue(name, out existing))
			{
				return existing.Source;
			}
			return null;
		}

		/// <summary>
		/// Matches by the new source's name and swaps only the Source, so targets already attached
		/// to the request stay.
		/// </summary>
		public void ReplaceConditionSource(IValueSource<bool> newsource)
		{
			LockCheck();
			ConditionRequest existing;
			if (m_table.TryGetValue(newsource.Name, out existing))
			{
				existing.Source = newsource;
			}
			else
			{
				throw new ArgumentNullException();
			}
		}
	}

	[System.Diagnostics.DebuggerDisplay("ValueSource {Name}")]
	public class ValueSource : IValueSource
	{
		protected string m_fieldname;
		protected IPropertyAccessor<double> m_templateindex;
		public ValueSource(string fieldname)
		{
			m_fieldname = fieldname;
		}

		/// <summary>
		/// This only works after Initialize; it reads the template value for the current simulation
		/// period.
		/// </summary>
		public double GetValue(ActionParameter param)
		{
			return m_templateindex[param.simperiod];
		}

		public void Initialize(ActionParameter param)
		{
			// The field accessor is resolved once here, so GetValue does not look up the name
			// again.
			m_templateindex = param.SimTemplate.SafeAccessorOf<double>(m_fieldname);
		}

		public string Name => m_fieldname;
	}

	public class SchadensverteilungQuantilDefined : Destiny.Schadensverteilung
	{
		protected readonly Destiny.Confidence[] m_quantile;
		protected readonly Destiny.Generator m_zufall;

		public SchadensverteilungQuantilDefined(Destiny.Confidence[] quantile)
		{
			m_quantile = quantile;
			m_zufall = Central.Instance.Get<Destiny.Randomizer>(Destiny.Randomizer.Key).GetDefaultGenerator();
		}

		public override double Draw()
		{
			double r;
			// The generator is the randomizer's default one, which other code can also reach, so
			// each draw takes a lock on it.
			lock (m_zufall)
			{
				r = m_zufall.NextDouble();
			}

			return GetValue(r, m_quantile);
		}

		public override double Draw(double level)
		{
			return GetValue(level, m_quantile);
		}

		/// <summary>
		/// Piecewise linear interpolation over points sorted by ascending level. For example, with
		/// points (0.5, 100) and (0.9, 300), level 0.7 gives 100 + 200·0.2/0.4 = 200. Levels at or
		/// below 0.5 give 100, levels above 0.9 give 300, and a null or empty table gives NaN.
		/// </summary>
		public static double GetValue(double level, Destiny.Confidence[] quantile)
		{
			if (quantile == null || quantile.Length == 0)
			{
				return double.NaN;
			}

			if (level <= quantile[0].level)
			{
				return quantile[0].maximum;
			}

			for (var i = 1; i < quantile.Length; i++)
			{
				if (level <= quantile[i].level)
				{
					return quantile[i - 1].maximum + (quantile[i].maximum - quantile[i - 1].maximum) * (level - quantile[i - 1].level) / (quantile[i].level - quantile[i - 1].level);
				}
			}

			return quantile[quantile.Length - 1].maximum;
		}

		public override string ToString()
		{
			return "Quantildefiniert";
		}

		public override int MinimumSample()
		{
			return 10000;
		}
	}

}
