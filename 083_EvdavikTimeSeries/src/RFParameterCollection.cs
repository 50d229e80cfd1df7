/*
 * Stores parameters by case-insensitive name and offers helpers that build common parameter
 * shapes. Every helper adds through Add(RFParameter), which rejects null. If an equal parameter
 * already sits under that name, Add returns the stored one; a different parameter under the same
 * name throws. Enumeration yields the stored parameters.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using static Evdavik.Central;

namespace Evdavik.TimeSeries
{
	public class RFParameterCollection : IEnumerable<RFParameter>
	{
		#region RFParameterCollection
		/// <summary>
		/// With OrdinalIgnoreCase, names such as "Rate" and "RATE" refer to the same entry.
		/// </summary>
		private readonly Dictionary<string, RFParameter> m_list = new Collections.NullableDictionary<string, RFParameter>(StringComparer.OrdinalIgnoreCase);
		#endregion

		#region Accessors
		public RFParameter this[string paramname]
		{
			get { return m_list[paramname]; }
		}
		#endregion

		#region Methodes
		public RFParameter Add(RFParameter parameter)
		{
			if (parameter == null) throw new ArgumentNullException("RFParameterCollection");
			RFParameter oldparam;
			if (m_list.TryGetValue(parameter.name, out oldparam))
			{
				// Adding an equal parameter twice is harmless, and the caller gets back the
				// instance already stored rather than its argument.
				if (oldparam.Equals(parameter)) return oldparam;
				throw new InvalidOperationException("key " + parameter.name + " already exists");
			}
			m_list.Add(parameter.name, parameter);
			return parameter;
		}

		public RFParameter Add(string key, string formula)
		{
			return Add(new RFParameter(){name=key, labelhtml=formula});
		}

		public RFParameter AddNamed(string key, string formula)
		{
			return Add(new RFParameter() { name = key, labelhtml = Sequences.Span(formula, key) });
		}

		protected void RemoveParameter(string name)
		{
			m_list.Remove(name);
		}

		public RFParameter AddEW(string name)
		{
			return Add(new RFParameter { name = name, labelhtml = Sequences.Index(name, "t"), periodicity=ParamPeriodicity.Yearly });
		}

		public RFParameter AddEW1Neg(string name)
		{
			// StartPeriod -1 with negative editing means one pre-start period:
			// RFProcess.InitializeParameter then fills t = -1 only.
			return Add(new RFParameter { name = name, labelhtml = Sequences.Index(name, "t"), StartPeriod = -1, EditablePeriods = editable.negative, periodicity = ParamPeriodicity.Yearly });
		}

		public RFParameter AddEW2Neg(string name)
		{
			// StartPeriod -2 makes InitializeParameter fill t = -2 and t = -1 from the parameter
			// set.
			return Add(new RFParameter { name = name, labelhtml = Sequences.Index(name, "t"), StartPeriod = -2, EditablePeriods = editable.negative, periodicity = ParamPeriodicity.Yearly });
		}
		#endregion

		public IEnumerator<RFParameter> GetEnumerator()
		{
			return m_list.Values.GetEnumerator();
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return m_list.Values.GetEnumerator();
		}
	}
}
