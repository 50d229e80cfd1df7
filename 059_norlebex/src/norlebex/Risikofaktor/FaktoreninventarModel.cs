using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Destiny;
using Evdavik.Documents;
using Evdavik.Matrix;
using Evdavik.TimeSeries;
using norlebex.Jitter;

namespace norlebex.Risikofaktor
{
	/// <summary>
	/// The risk factors of a document (document member RF.RFI): the factors of the current
	/// scenario with their processes, their correlations and their effects on plan positions.
	/// As an IFaktoreninventar it gives the expected values of the factors.
	/// </summary>
	public class Faktoreninventar : IFaktoreninventar
	{
		private RFSzenario m_szenario = new RFSzenario() { name = "Standard" };

		[XmlIgnore]
		public RFSzenario CurrentSzenario
		{
			get { return m_szenario; }
			set { m_szenario = value ?? new RFSzenario(); }
		}

		[XmlArray("Faktoren")]
		public Evdavik.TimeSeries.Risikofaktor[] __Faktoren
		{
			get { return m_szenario.faktoren; }
			set { m_szenario.faktoren = value; }
		}

		public SparseMatrix korrelationen { get; set; } = new SparseMatrix();

		public BindingList<RFWirkung> Wirkungen { get; set; }

		/// <summary>ids of factors that are defined but switched off for the simulation</summary>
		public List<string> Disabled { get; set; } = new List<string>();

		public static SafeWrap<Faktoreninventar> DefaultWrap(IDoc doc) => RF.RFI.Wrap(doc);

		/// <summary>
		/// The factors of the current scenario that have a definition and are not disabled, each
		/// with its definition.
		/// </summary>
		public Assortment NonDisabledFaktorDefinitions(IEnumerable<ITSDef> definitions)
		{
			var defs = definitions.ToDictionary(d => d.ID, StringComparer.OrdinalIgnoreCase);
			return new Assortment(m_szenario.faktoren
				.Where(f => defs.ContainsKey(f.id) && !Disabled.Contains(f.id, StringComparer.OrdinalIgnoreCase))
				.Select(f => new TSWithDef(defs[f.id], f)));
		}

		#region IFaktoreninventar (expected values)

		public IRisikofaktor this[string key]
		{
			get
			{
				if (!ContainsKey(key)) m_szenario.EnsureCreation(RFSetup.CurrentDefinitions.All); // the defined factors, as a run makes them (RFComponent)
				return ContainsKey(key) ? new RFErwartungswert(m_szenario[key]) : null;
			}
		}

		public IRisikofaktorYear this[string key, int year] => new SimFaktorYear() { faktor = this[key], year = year };

		public bool ContainsKey(string key) => m_szenario.faktoren.Any(f => string.Equals(f.id, key, StringComparison.OrdinalIgnoreCase));

		#endregion

		/// <summary>Converts an amount in the currency into EUR with the expected exchange rate (currency units per EUR) of the year.</summary>
		public double ConvertToEUR(double amount, int year, string currency)
		{
			if (string.IsNullOrEmpty(currency) || currency == "EUR") return amount;
			if (!ContainsKey(currency)) m_szenario.EnsureCreation(RFSetup.CurrentDefinitions.All); // the factors not made yet (the page "Risikofaktoren" makes them)
			if (!ContainsKey(currency)) throw new InvalidOperationException("Währung " + currency + " ist kein Risikofaktor");
			return amount / this[currency][year];
		}

		public double ConvertFromTo(double amount, int year, string currencyFrom, string currencyTo)
		{
			double eur = ConvertToEUR(amount, year, currencyFrom);
			if (string.IsNullOrEmpty(currencyTo) || currencyTo == "EUR") return eur;
			if (!ContainsKey(currencyTo)) throw new InvalidOperationException("Währung " + currencyTo + " ist kein Risikofaktor");
			return eur * this[currencyTo][year];
		}
	}

	/// <summary>
	/// The expected values of a factor as a series. Before the first plan year (the year before the plan, as the
	/// asset positions read it) a factor holds its first year's value where the configuration assumes the factors
	/// constant before it (NORLEBEX.RF AssumeConstantFaktorBeforeYear0), else it has none (NaN).
	/// </summary>
	public class RFErwartungswert : IRisikofaktor
	{
		private readonly Evdavik.TimeSeries.Risikofaktor m_rf;
		public RFErwartungswert(Evdavik.TimeSeries.Risikofaktor rf) { m_rf = rf; }
		public double this[int year] => year >= 0 ? m_rf.Erwartungswert(year) : RFSetup.Configuration.AssumeConstantFaktorBeforeYear0 ? m_rf.Erwartungswert(0) : double.NaN;
		public double GrowthRate(int year) => this[year] / this[year - 1];
	}

	/// <summary>The user-defined risk factor definitions of a document (member RF.UDF).</summary>
	public class RFUserDefinition
	{
		[XmlArray("Faktoren")]
		public BindingList<RFDef> udfaktoren { get; set; } = new BindingList<RFDef>();
	}

}
