/*
 * Converts amounts between euro and another currency for a year using a risk factor's yearly
 * value. CreateKurs returns Euro for "EUR", wraps the named factor otherwise, and throws when the
 * factor inventory lacks that currency.
 */
using System;
using Evdavik.TimeSeries;

namespace norlebex.KreditSpiegel
	{
	public class NonEuro : IKurs
		{
		protected IRisikofaktor m_faktor;
		protected NonEuro(IRisikofaktor waehrung)
			{ m_faktor = waehrung; }
		#region IKurs Members

		/// <summary>
		/// With a factor of 1.1 in that year, 100 EUR becomes 110, and ConvertToEUR divides 110
		/// back to 100.
		/// </summary>
		public double ConvertFromEUR(double amount, int year)
			{
			return amount * m_faktor[year];
			}

		public double ConvertToEUR(double amount, int year)
			{
			return amount / m_faktor[year];
			}

		#endregion
		public static IKurs CreateKurs(string waehrung, IFaktoreninventar rf)
			{
			if (waehrung == "EUR")
				return new Euro();
			IRisikofaktor faktor = rf[waehrung];
			if (faktor == null)
				throw new InvalidOperationException(string.Format("Währung {0}", waehrung));
			return new NonEuro(faktor);
			}
		public override string ToString()
			{
			return string.Format("Risikofaktor({0})={1}", m_faktor, m_faktor);
			}
		}
	}
