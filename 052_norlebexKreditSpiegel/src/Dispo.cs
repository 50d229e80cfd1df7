using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Sim;
using Evdavik.TimeSeries;
using norlebex.Risikofaktor;

namespace Evdavik.Aggr
{
	/// <summary>The overdraft state of one simulation thread (last period).</summary>
	public interface IDispoRahmen
	{
		double LastDispoInanspruchnahme { get; }
		double LastDispoNominal { get; }
		double LastDispoUeberziehung { get; }
		double LastDispoZinsaufwand { get; }
	}

	/// <summary>A normalizer component that runs the overdraft lines per thread.</summary>
	public interface IDispoRahmenProvider
	{
		IDispoRahmen GetDR(int thread);
	}
}

namespace norlebex.KreditSpiegel
{
	using Evdavik.Aggr;

	/// <summary>A key figure the credit line limits are tied to (catalogue "NORLEBEX.Dispo", file Dispokennzahlen).</summary>
	public class DispoKennzahl
	{
		/// <summary>Position of the annual statement.</summary>
		[XmlAttribute] public string member = "Finanzrating";
		[XmlAttribute] public string label;
		/// <summary>True when large values are the good ratings (AAA); the limits are then negated.</summary>
		[XmlAttribute] public bool GrossesRatingIsAAA;
		[XmlAttribute] public double UntergrenzeDefault;
		[XmlAttribute] public double ObergrenzeDefault;
		/// <summary>Value range of the key figure (best and worst value), for the editors and the rating scale.</summary>
		[XmlAttribute] public double BestCase;
		[XmlAttribute] public double WorstCase;
		/// <summary>Text describing the scale (shown next to the limits).</summary>
		[XmlAttribute] public string ScaleDescription;
		/// <summary>Number format of the key figure's value.</summary>
		[XmlAttribute] public string FormatString = "0.##";

		[XmlIgnore] public string DisplayName => string.IsNullOrEmpty(label) ? member : label;

		public override string ToString() => DisplayName;
	}

	[XmlRoot("DispoKennzahlen")]
	public class DispoKennzahlen
	{
		[XmlElement("Kennzahl")]
		public DispoKennzahl[] Kennzahlen = new DispoKennzahl[0];

		/// <summary>Further positions offered in the credit line formulas.</summary>
		[XmlElement("FormelPosition")]
		public string[] FormelPositionen;

		/// <summary>The key figure of the member (case ignored), else the first one.</summary>
		public DispoKennzahl Find(string member) =>
			Kennzahlen.FirstOrDefault(k => string.Equals(k.member, member, StringComparison.OrdinalIgnoreCase)) ?? Kennzahlen.FirstOrDefault();
	}

	/// <summary>The overdraft parameters of a document (member KS.DispoParameter).</summary>
	public class DispoParameter : LiquiditaetsParameter
	{
		private DispoMethod m_method = DispoMethod.Zins;

		/// <summary>How the overdraft use is spread over the overdraft credits.</summary>
		public DispoMethod DispoMethod { get => m_method; set { if (value != m_method) { m_method = value; OnPropertyChanged(); } } }

		/// <summary>Key figure the ABS credits are judged by.</summary>
		public string abskennzahl { get => m_abs ?? Param.member; set { m_abs = value; OnPropertyChanged(); } }
		private string m_abs;
	}

	/// <summary>One overdraft credit in the simulation: fixed rates of the start date, limit in its currency.</summary>
	public class Dispo
	{
		private readonly Dictionary<int, TDispo> m_threads = new Dictionary<int, TDispo>();

		public Dispo(string name, ZinsDefinition zins, double limit, ZinsDefinition uezins, string waehrung, string id, bool hausbank, double gewicht, Recovery recovery)
		{
			this.name = name; Zins = zins; Limit = limit; UeZins = uezins; this.waehrung = waehrung; this.id = id;
			Hausbankkredit = hausbank; Gewicht = gewicht; RecoveryRate = recovery;
		}

		public string name { get; }
		public string id { get; }
		public string waehrung { get; }
		public ZinsDefinition Zins { get; }
		public ZinsDefinition UeZins { get; }
		public double Limit { get; }
		public bool Hausbankkredit { get; }
		public Recovery RecoveryRate { get; }
		/// <summary>Share of the overdraft use (proportional and absolute methods).</summary>
		public double Gewicht { get; set; }
		/// <summary>The amount the line may carry (its limit).</summary>
		public double Aushaftung => Limit;
		public bool IsFixZins => Zins.IsFixZins();
		public double FixZinsSatz => Zins.Festzins;

		public TDispo ToTDispo(int thread, IFaktoreninventar fi)
		{
			lock (m_threads) return m_threads[thread] = new TDispo(this, fi);
		}

		/// <summary>The thread copies, by thread number.</summary>
		public TDispo[] GetThreadDispo()
		{
			lock (m_threads) return m_threads.OrderBy(x => x.Key).Select(x => x.Value).ToArray();
		}

		public override string ToString() => string.Format("{0}: Limit {1:N0} {2}, Zins {3:0.###%}, Überziehungszins {4:0.###%}", name, Limit, waehrung, Zins.Festzins, UeZins.Festzins);
	}

	/// <summary>The state of an overdraft line in one simulation thread.</summary>
	public class TDispo
	{
		private readonly Dispo m_d;
		private readonly IFaktoreninventar m_fi;
		private double m_kurs = 1.0;

		public TDispo(Dispo d, IFaktoreninventar fi) { m_d = d; m_fi = fi; }

		public Dispo Dispo => m_d;
		public double Gewicht => m_d.Gewicht;
		public double LastLimitEUR { get; private set; }
		public double LastInanspruchnahmeEUR { get; private set; }
		private double m_lastZins;

		/// <summary>Converts the limit with the exchange rate (currency units per EUR) of the period.</summary>
		public void UpdateLimitEUR(int period)
		{
			m_kurs = string.IsNullOrEmpty(m_d.waehrung) || m_d.waehrung == "EUR" || m_fi == null || !m_fi.ContainsKey(m_d.waehrung) ? 1.0 : m_fi[m_d.waehrung][period];
			LastLimitEUR = m_d.Limit / m_kurs;
		}

		/// <summary>Books the use (EUR) of the period and returns its interest: normal rate up to the limit, overdraft rate above.</summary>
		public double Set(double amountEUR, int period)
		{
			LastInanspruchnahmeEUR = amountEUR;
			double norm = LastNormIanspruchnahmeEur();
			m_lastZins = NormZinsaufwand(norm, period) + UeZinsaufwand(Math.Max(0, amountEUR - norm), period);
			return m_lastZins;
		}

		public double LastInanspruchnahme() => LastInanspruchnahmeEUR * m_kurs;
		public double LastNormIanspruchnahmeEur() => Math.Max(0, Math.Min(LastInanspruchnahmeEUR, LastLimitEUR));
		public double NormZinsaufwand(double amountEUR, int period) => amountEUR * m_d.Zins.Festzins;
		public double UeZinsaufwand(double amountEUR, int period) => amountEUR * m_d.UeZins.Festzins;
		public double LastZinsaufwand(int period) => m_lastZins;

		/// <summary>Interest of the use up to the limit plus at most 'maxueberziehung' overdraft.</summary>
		public double LastNormUebZinsaufwandEUR(double maxueberziehung, int period)
		{
			double norm = LastNormIanspruchnahmeEur();
			double ueb = Math.Max(0, Math.Min(LastInanspruchnahmeEUR, LastLimitEUR + maxueberziehung) - norm);
			return NormZinsaufwand(norm, period) + UeZinsaufwand(ueb, period);
		}
	}

	/// <summary>
	/// Spreads the overdraft use of a period over the overdraft credits; returns the interest.
	/// Above the sum of the limits every line is full and the rest is overdrawn evenly.
	/// </summary>
	public abstract class DispoSplitter
	{
		public double SplitDispos(TDispo[] dispos, double amountEUR, ActionParameter param) => SplitDispos(dispos, amountEUR, param.Period);

		public double SplitUeberziehung(TDispo[] dispos, double ueberziehungEUR, ActionParameter param) => SplitUeberziehung(dispos, ueberziehungEUR, param.Period);

		/// <summary>Books a use up to the sum of the limits on the lines of the period; returns the interest.</summary>
		public abstract double SplitDispos(TDispo[] dispos, double amountEUR, int period);

		/// <summary>Every line full, the overdraft above the sum of the limits spread evenly; returns the interest.</summary>
		public virtual double SplitUeberziehung(TDispo[] dispos, double ueberziehungEUR, int period)
		{
			double z = 0;
			foreach (TDispo d in dispos)
				z += d.Set(d.LastLimitEUR + ueberziehungEUR / dispos.Length, period);
			return z;
		}

		/// <summary>Spread by the lines' weights (equal when all are 0).</summary>
		protected static double ByWeight(TDispo[] dispos, double amountEUR, int period)
		{
			double sum = dispos.Sum(d => d.Gewicht);
			double z = 0;
			foreach (TDispo d in dispos)
				z += d.Set(amountEUR * (sum > 0 ? d.Gewicht / sum : 1.0 / dispos.Length), period);
			return z;
		}
	}

	/// <summary>Only one overdraft credit: it carries everything.</summary>
	public class DispoSplitterSingleKredit : DispoSplitter
	{
		public override double SplitDispos(TDispo[] dispos, double amountEUR, int period) => dispos.Sum(d => d.Set(d == dispos[0] ? amountEUR : 0, period));
		public override double SplitUeberziehung(TDispo[] dispos, double ueberziehungEUR, int period) => SplitDispos(dispos, dispos[0].LastLimitEUR + ueberziehungEUR, period);
	}

	/// <summary>The lines are used in their order (ascending rate), each up to its limit.</summary>
	public class DispoSplitterZins : DispoSplitter
	{
		protected readonly double m_aushaftung;
		public DispoSplitterZins(double aushaftung) { m_aushaftung = aushaftung; }

		public override double SplitDispos(TDispo[] dispos, double amountEUR, int period)
		{
			double rest = Math.Max(0, amountEUR), z = 0;
			foreach (TDispo d in dispos)
			{
				double use = Math.Min(rest, d.LastLimitEUR);
				rest -= use;
				z += d.Set(use, period);
			}
			return z;
		}
	}

	/// <summary>The use is split by the shares of the lines in the total limit.</summary>
	public class DispoSplitterMethodProportional : DispoSplitterZins
	{
		public DispoSplitterMethodProportional(double aushaftung) : base(aushaftung) { }
		public override double SplitDispos(TDispo[] dispos, double amountEUR, int period) => ByWeight(dispos, Math.Max(0, amountEUR), period);
	}

	/// <summary>The use is split by the weights entered with the overdraft credits.</summary>
	public class DispoSplitterMethodAbsolute : DispoSplitterZins
	{
		public DispoSplitterMethodAbsolute(double aushaftung) : base(aushaftung) { }
		public override double SplitDispos(TDispo[] dispos, double amountEUR, int period) => ByWeight(dispos, Math.Max(0, amountEUR), period);
	}

	/// <summary>The lines are used by ascending rate (no total given).</summary>
	public class DispoSplitterSimple : DispoSplitterZins
	{
		public DispoSplitterSimple() : base(0) { }
	}
}

namespace norlebex.KreditSpiegel
{
	/// <summary>The credit line parameters of the complex credit line (member KS.KreditrahmenParameter).</summary>
	public class KreditrahmenParameter : LiquiditaetsParameter { }

	/// <summary>One term of a credit line formula: factor times a position of the annual statement.</summary>
	public class KreditrahmenItem
	{
		[System.Xml.Serialization.XmlAttribute] public string member;
		[System.Xml.Serialization.XmlAttribute] public double faktor;
	}
}
