/*
 * Holds one scenario's risk factors keyed by ID, ignoring case. Each held factor is subscribed to
 * PropertyChanged, which is forwarded as RFChanged with the factor ID and property name. Its
 * TempResult points at the shared results, whose Simulator is RFSimulateAll. Replacing or removing
 * a factor unsubscribes it and clears its TempResult, so the detached factor stops raising
 * RFChanged and stops using these results.
 */
using Evdavik;
using Evdavik.Distribution;
using Evdavik.Documents;
using Evdavik.Fluctuation;
// using Evdavik.PrimaryExperience;
using Evdavik.TimeSeries;
using Evdavik.TimeSeries.Data;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace norlebex.Risikofaktor
{
	using Risikofaktor = Evdavik.TimeSeries.Risikofaktor;

	public class RFSzenario
	{
		public string name;

		protected readonly Dictionary<string, Risikofaktor> m_faktoren;
		public event RFChangedHandler RFChanged;
		readonly Risikofaktor.RFSzenarioResults m_results;

		public RFSzenario()
		{
			m_faktoren = new Dictionary<string, Risikofaktor>(StringComparer.OrdinalIgnoreCase);
			m_results = new Risikofaktor.RFSzenarioResults() { Simulator = new norlebex.Risikofaktor.RFSimulateAll() };
		}

		public void CopyFrom(RFSzenario refe)
		{
			// Old factors are detached before clearing. The new entries are CreateCopy copies, so
			// this scenario does not hold refe's objects, and each copy is attached like any other
			// factor.
			foreach (var old in m_faktoren.Values)
			{
				old.PropertyChanged -= RFSzenario_PropertyChanged;
				old.TempResult = null;
			}
			m_faktoren.Clear();
			foreach (var x in refe.faktoren)
			{
				m_faktoren[x.id] = x.CreateCopy();
				m_faktoren[x.id].PropertyChanged += RFSzenario_PropertyChanged;
                m_faktoren[x.id].TempResult = m_results;
			}
		}

		void RFSzenario_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			RFChanged?.Invoke(this, ((Risikofaktor)sender).id, e.PropertyName);
		}

		public Risikofaktor this[string id]
		{
			get
			{
				Risikofaktor x;
				// A missing ID creates a default factor on read, so the getter does not return
				// null and the scenario grows.
				if (!m_faktoren.TryGetValue(id, out x))
				{
					x = new Risikofaktor(id);
					// its processes' parameters (their defaults) at once: the document writes them (AnyElement), which fails for one not set
					x.Chain.Validate(x.Parameter);
					x.PropertyChanged += RFSzenario_PropertyChanged;
					x.TempResult = m_results;
					m_faktoren[id] = x;
				}
				return x;
			}
			set
			{
				// The slot is chosen by value.id. A factor already there is detached first, and
				// reassigning the same instance returns early, so it is not subscribed twice.
				if (m_faktoren.ContainsKey(value.id))
				{
					if (m_faktoren[value.id] == value)
						return;
					m_faktoren[value.id].PropertyChanged -= RFSzenario_PropertyChanged;
                    m_faktoren[value.id].TempResult = null;
                }
				// The new value is subscribed and shares this scenario's results.
				value.PropertyChanged += RFSzenario_PropertyChanged;
				value.TempResult = m_results;
				m_faktoren[value.id] = value;
			}
		}

		/// <summary>
		/// Reads the indexer for each definition ID, so each defined factor exists with its default
		/// parameters.
		/// </summary>
		public void EnsureCreation(IEnumerable<ITSDef> definitions)
		{
			foreach (var x in definitions)
				_ = this[x.ID];
		}

		public Risikofaktor[] faktoren
		{
			// Returns a new array, so editing it does not change the scenario.
			get { return m_faktoren.Values.ToArray(); }
			set
			{
				foreach (var x in m_faktoren.Values)
				{
					x.PropertyChanged -= RFSzenario_PropertyChanged;
					x.TempResult = null;
				}
				m_faktoren.Clear();
				// A null array leaves the scenario empty, and null entries are skipped.
				if (value != null)
				{
					foreach (var x in value)
					{
						if (x != null)
						{
							x.PropertyChanged += RFSzenario_PropertyChanged;
							x.TempResult = m_results;
							m_faktoren[x.id] = x;
						}
					}
				}
			}
		}

		public void RemoveFaktoren(IEnumerable<string> faktor)
		{
			foreach (var x in faktor)
				RemoveFaktor(x);
		}

		public void RemoveFaktor(string faktor)
		{
			Risikofaktor x;
			// Unknown IDs are ignored.
			if (m_faktoren.TryGetValue(faktor, out x))
			{
				x.PropertyChanged -= RFSzenario_PropertyChanged;
                x.TempResult = null;
				m_faktoren.Remove(faktor);
			}
		}

		public delegate void RFChangedHandler(object sender, string rf, string property);

	}
}
