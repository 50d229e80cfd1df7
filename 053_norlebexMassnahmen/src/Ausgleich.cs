using System;
using Evdavik;
using Evdavik.Properties;

namespace norlebex.Massnahmen
{
	/// <summary>
	/// Balances a year after one of its positions was changed: the gap between total assets and
	/// total liabilities is financed by the bank (verbindlichkeitenBanken, with interest fkzins on
	/// the new debt booked into zinsaufwendungen) or, when liabilities exceed assets, parked in
	/// liquideMittel. Interest changes the result and so the equity, so it repeats until the sheet
	/// balances.
	/// </summary>
	public class BankAusgleich : JAAusgleich
	{
		public static IDType<Prop> BilanzsummeAktiv = "BilanzsummeAktiv";
		public static IDType<Prop> BilanzsummePassiv = "BilanzsummePassiv";
		const int MaxIterations = 50;
		const double Genauigkeit = 1e-6;

		public double fkzins { get; set; }

		/// <summary>A balancing for years of the given template (the previous year's template is not needed by the bank balancing).</summary>
		public JAAusgleich GetAusgleich(PropertyTemplate template, PropertyTemplate vorjahr) => new BankAusgleich() { fkzins = fkzins };

		public void Ausgleich(PropertyProvider p)
		{
			for (int i = 0; i < MaxIterations; i++)
			{
				double luecke = p[BilanzsummeAktiv] - p[BilanzsummePassiv];
				if (Math.Abs(luecke) < Genauigkeit) return;
				if (luecke > 0.0)
				{
					// more assets than liabilities: the bank finances the gap, with interest
					p[Positionen.verbindlichkeitenBanken] += luecke;
					p[Positionen.zinsaufwendungen] += luecke * fkzins;
				}
				else
				{
					// liabilities exceed assets: the surplus goes into cash
					p[Positionen.liquideMittel] -= luecke;
				}
			}
		}
	}

	/// <summary>The balancing used when no measures normalizer is stored in the document: the bank balancing.</summary>
	public class DefaultAusgleich : JAAusgleich
	{
		public BankAusgleich Bank { get; } = new BankAusgleich();

		public double fkzins { get => Bank.fkzins; set => Bank.fkzins = value; }

		public void Ausgleich(PropertyProvider p) => Bank.Ausgleich(p);
	}
}
