/*
 * Computes company WACC variants. The market-oriented variant without a stock-market value finds
 * equity by fixed-point iteration. Each pass feeds the last equity value in as the market value of
 * a WACCMarktorientiertMitBoersenwert, swaps that WACC into a risk-surcharge valuation entity, and
 * takes the entity's company value as the next equity.
 */
using Evdavik;
// using Managers.UWert;
// using Managers.UWert.Oberflaechen;
using Evdavik.Aggr;
// using Evdavik.Fluctuation.Default;
using Evdavik.Services;

namespace norlebex.UWert
{
	public class WACCMarktorientiertOhneBoersenwert : WACCMarktorientiert
	{
		protected readonly UWDocument m_doc;
		protected readonly int m_LaengePhase0;
		protected readonly SimResultAlternative m_ms;
		protected readonly UnternehmenswertParameter m_u;
		protected readonly WachstumsParameter m_w;

		public WACCMarktorientiertOhneBoersenwert(UWDocument doc, SimResultAlternative ms, UnternehmenswertParameter uw, WachstumsParameter w, int LaengePhase0)
			: base(uw)
		{
			m_u = uw;
			m_w = w;
			m_LaengePhase0 = LaengePhase0;
			m_doc = doc;
			m_ms = ms;
		}

		public override double Eigenkapitalwert(IWACCParameter w)
		{
			// Kalibrierung
			double eigenkapital = m_doc.Planungen[0]["eigenkapital"];
			WACCMarktorientiertMitBoersenwert _wacc = new WACCMarktorientiertMitBoersenwert(m_u, eigenkapital);
			UWWACCEntity entity = (UWWACCEntity)UWRisikozuschlag.Create(m_doc, m_ms, _wacc); // neue Instanz zum Unternehmenswert
			// At most 501 passes are made. The loop stops early on NaN or when the relative change
			// falls below 1e-6, e.g. 1000.0 to 1000.0005. Either way the last value is returned,
			// so a NaN result passes through.
			for (int j = 0; j <= 500; j++)
			{
				double ek_alt = eigenkapital;
				_wacc.SetBoersenwert(eigenkapital);
				entity.ReplaceWACC(_wacc, m_ms);
				eigenkapital = entity.Unternehmenswert();
				if (double.IsNaN(eigenkapital))
				{
					break;
				}
				if (System.Math.Abs(eigenkapital / ek_alt - 1.0) < 1e-6)
				{
					break;
				}
			}
			return eigenkapital;
		}
	}

	public class WACCZielkapitalstruktur : WACC
	{
		protected readonly double m_add;
		protected readonly double m_zeq;

		public WACCZielkapitalstruktur(UnternehmenswertParameter uw) : base(uw)
		{
			m_zeq = uw.zieleigenkapitalquote;
			// This is the tax-shielded debt weight. Tax 0.3, factor 1 and target equity ratio 0.4
			// give 0.7 * 0.6 = 0.42. With EKK 10% and FKK 5%, wacc is 0.04 + 0.021 = 6.1%.
			m_add = (1.0 - uw.Steuersatz * uw.steuersatz0b) * (1.0 - uw.zieleigenkapitalquote);
		}

        public override double wacc(IWACCParameter w)
        {
            return m_EKK.Eigenkapitalkosten(w) * m_zeq + m_add * m_FKK.Fremdkapitalkosten(w);
        }

        public override string TypText
        {
            get { return string.Format(" ({0})", _CentralServices.Translator(Evdavik.Central.Instance)["VC.NachZielkapitalstruktur"]); }
        }
    }
}
