/*
 * Holds an ordered list of RFProcess steps and exposes it read-only for enumeration. Its helpers
 * act across all steps: validating them, merging their formulas into one, flattening their
 * parameters and adding form fields for those parameters. Clone copies the list but shares the
 * process objects.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

namespace Evdavik.TimeSeries
{
	// using Coder;

	public class RFProcessChain : IReadOnlyCollection<RFProcess>
	{
		#region Constructors
		private readonly List<RFProcess> m_chain;

		public RFProcessChain()
		{
			m_chain = new List<RFProcess>();
		}

		/// <summary>
		/// The eps process is added before the main process, so it comes first in the list. Either
		/// one may be null and is then skipped.
		/// </summary>
		public RFProcessChain(RFProcess process, RFProcess epsProcess)
			: this()
		{
			if (epsProcess != null) m_chain.Add(epsProcess);
			if (process != null) m_chain.Add(process);
		}
		#endregion

		public void Add(RFProcess process)
		{
			m_chain.Add(process);
		}

		public void Replace(IEnumerable<RFProcess> list)
		{
			// Replaces the whole content with the given sequence, which is enumerated once.
			m_chain.Clear();
			m_chain.AddRange(list);
		}

		public RFProcessChain Clone()
		{
			RFProcessChain result = new RFProcessChain();
			// Shallow copy: the new chain has its own list but holds the same RFProcess instances.
			result.m_chain.AddRange(m_chain);
			return result;
		}

		public void Validate(RFParameterSet param)
		{
			foreach (var process in m_chain) process.Validate(param);
		}

		/// <summary>
		/// Merge always evaluates the end (=last) of the list first
		/// </summary>
		public RFFormula MergeFormula()
		{
			// An empty chain gives null, and a single step gives that step's own Formula object.
			if (m_chain.Count == 0) {
				return null;
			}

			if (m_chain.Count == 1)
				{
				return m_chain[0].Formula;
				}
			else
			{
				// Works on a reversed copy, so m_chain keeps its order. With steps A, B and C the
				// result is Merge(Merge(C, B), A).
				List<RFProcess> tmp = new List<RFProcess>(m_chain);
				tmp.Reverse();
				RFFormula result = RFFormula.Merge(tmp[0].Formula, tmp[1].Formula);
				if (tmp.Count > 2)
				{
					for (int i = 2; i < tmp.Count; i++)
					{
						result = RFFormula.Merge(result, tmp[i].Formula);
					}
				}
				return result;
			}
		}

		public IEnumerable<RFParameter> Parameter => m_chain.SelectMany(x => x.Parameters);


		[SuppressMessage("ReSharper", "PatternIsRedundant")]
		public void AddParameter(IProcessForm sample, Risikofaktor faktor, int StartYear)
		{
			foreach (RFProcess process in m_chain)
			{
				if (process.Parameters != null)
				{
					foreach (RFParameter param in process.Parameters)
					{
						// A Double parameter becomes a single field when Permanent and a yearly
						// vector starting at StartYear when Yearly. A Cabinet parameter is added
						// only when Permanent. Any other combination adds nothing.
						if (param.paramtype == ParamType.Double)
						{
							if (param.periodicity == ParamPeriodicity.Permanent)
							{
								sample.AddSingle(new DoubleValue(param){FormatString = "#,##0.####"});
							}
							else if (param.periodicity == ParamPeriodicity.Yearly)
							{
								sample.AddVector(new ParamVector(param, faktor){FormatString = "#,##0.####"}, StartYear);
							}
						}
						if (param.paramtype == ParamType.Cabinet)
						{
							if (param.periodicity == ParamPeriodicity.Permanent)
							{
								sample.AddSingle(new CabinetValue(param));
							}
						}
					}
				}
			}
		}




		public int Count => m_chain.Count;
		public IEnumerator<RFProcess> GetEnumerator()
		{
			return m_chain.GetEnumerator();
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return m_chain.GetEnumerator();
		}
	}
}
