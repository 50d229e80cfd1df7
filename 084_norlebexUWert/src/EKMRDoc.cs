/*
 * Derives cost of equity and WACC figures from the valuation parameters and one data set. It gives
 * a beta-based cost and a rating-based cost from the default probability 1 − Niveau. It also gives
 * the beta implied by the rating cost, and two WACC values weighted by one year's equity and
 * operating assets.
 */
using Evdavik.Destiny;
using Evdavik.Properties;

namespace norlebex.UWert
{
	public abstract class EKMRDoc
	{
		private readonly EKMRData m_ekmr;
		private readonly UnternehmenswertParameter m_uw;

		public EKMRDoc(UnternehmenswertParameter uw,EKMRData ekmr)
		{
			m_uw = uw;
			m_ekmr = ekmr;
		}

		public double EKKBeta()
		{
			return RLZ + EquityBeta * (EMR - RLZ);
		}

		public double EKKRating()
		{
			// At PD 0 the inverse normal is unbounded, so the market return is returned directly.
			if (PD == 0) return EMR;
			double k = -(EMR + NormalZufall.NormInv(PD, 0, 1) * DevMR);
			return (EMR - (1 - k) * (RLZ + FKZ)) / k;
		}

		public double RisikoBeta()
		{
			return (EKKRating() - RLZ) / (EMR - RLZ);
		}

		public double WACCBeta(PropertyProvider jahr)
		{
			double ke = jahr["eigenkapital"], nv = jahr["betriebsnotwendigesVermoegenCE"];
			// Equity cost is weighted by equity, and the after-tax debt rate EMR + FKZ by the
			// remaining operating assets; nv of 0 divides by zero.
			return (EKKBeta() * ke + (EMR + FKZ) * (nv - ke) * (1 - Steuersatz)) / nv;
		}

		public double WACCRating(PropertyProvider jahr)
		{
			double ke = jahr["eigenkapital"], nv = jahr["betriebsnotwendigesVermoegenCE"];
			return (EKKRating() * ke + (EMR + FKZ) * (nv - ke) * (1 - Steuersatz)) / nv;
		}

		public EKMRData data => m_ekmr;
		private UnternehmenswertParameter uw => m_uw;

		public double DevMR => uw.DevMR;
		public double EMR => uw.RenditeMarktportfolio;
		public double EquityBeta => data.EquityBeta;
		public double FKK => uw.fremdkapitalzins;
		public double FKZ => FKK - RLZ;
		public double PD => 1 - uw.Niveau;
		public double RLZ => uw.rlz;
		public double Steuersatz => uw.Steuersatz2;
	}
}
