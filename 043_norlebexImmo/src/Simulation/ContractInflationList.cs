/*
 * Tracks one contract's rent indexation. StartInflation sets the first adaptation month and the
 * minimum absolute rise. PriceAdaption is then called month by month: in a matching month it
 * compounds the prototype's growth and inflates the contract price. The applied factor changes
 * only once growth passes a relative threshold and the cold-rent increase exceeds that minimum.
 */
using Evdavik.Destiny;


namespace norlebex.Immo.Simulation
{
	public class ContractInflationList
	{
		private readonly PrototypeRentInflationList prototype;
		private readonly PrototypeRentInflationList marketindex;

		private double NextThreshold;
		private readonly double InitialThreshold;
		private readonly double InflationAbsolute;
		private readonly int InflationStartMonth;

		private double CurrentInflation;
		private double m_adaptiveInflation;
		private double CMI;
		private double InflationAbsoluteCurrency;

		private int nextinflation;
		private int adaption;

		public ContractInflationList(PrototypeRentInflationList prototype, PrototypeRentInflationList marketindex, double Threshold, double InflationAbsolute, int InflationStartMonth)
		{
			this.prototype = prototype;
			this.marketindex = marketindex;
			// Stored as a factor, so a threshold of 0.05 becomes 1.05.
			InitialThreshold = 1 + Threshold;
			this.InflationAbsolute = InflationAbsolute;
			this.InflationStartMonth = InflationStartMonth;
			NextThreshold = InitialThreshold;
			CurrentInflation = double.NaN;
		}

		public void StartInflation(int adaption, int month, ContractPrice cp)
		{
			if (adaption > 0)
			{
				this.adaption = adaption;
				int adaptionyear = month / 12;
				int startofadaption = month;
				// Steps forward by adaption until the month falls in a later calendar year and at
				// least InflationStartMonth months later; month 14, adaption 12, start 0 gives 26.
				while (startofadaption / 12 <= adaptionyear || startofadaption < month + InflationStartMonth)
					startofadaption += adaption;

				CurrentInflation = 1.0;
				NextThreshold = InitialThreshold;
				CMI = marketindex.CommonGrowth;
				InflationAbsoluteCurrency = (InflationAbsolute * cp.Kaltmiete) * CMI;
				m_adaptiveInflation = CMI;
				nextinflation = startofadaption;
			}
			else
			{
				// -1 matches no month from zero upward, so PriceAdaption does nothing.
				nextinflation = -1;
			}
		}

		public void PriceAdaption(int month, ContractPrice cp)
		{
			if (month == nextinflation)
			{
				CurrentInflation *= prototype.CommonCurrent1;
				if ((CurrentInflation > NextThreshold) && ((cp.Kaltmiete * CurrentInflation) - cp.Kaltmiete) > InflationAbsoluteCurrency)
				{
					m_adaptiveInflation = CurrentInflation * CMI;
					// The next threshold builds on the level just reached: 1.06 with factor 1.05
					// gives 1.113.
					NextThreshold = CurrentInflation * InitialThreshold;
				}

				cp.Inflate(m_adaptiveInflation);
				nextinflation += System.Math.Max(12, adaption);
			}
		}

		public double CurrentMarketIndex { get { return marketindex.CommonGrowth; } }

		public void Validate(int year)
		{
			prototype.Validate(year);
			marketindex.Validate(year);
		}
	}
}
