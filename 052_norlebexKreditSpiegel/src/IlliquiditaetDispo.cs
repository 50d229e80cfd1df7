using Evdavik.Aggr;
using Evdavik.Sim;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Illiquidity against the credit line of the liquidity parameters, where the overdraft part
	/// is at least the sum of the overdraft credits' limits of the thread (from the normalizer's
	/// overdraft component; 0 when there is none).
	/// </summary>
	public class IlliquiditaetDispo : IlliquiditaetKreditrahmen
	{
		private readonly IDispoRahmenProvider m_dr;

		public IlliquiditaetDispo(LiquiditaetsParameter kp, IDispoRahmenProvider dr) : base(kp)
		{
			m_dr = dr;
		}

		public override IValueSource<double> CloneDoubleSource() => new IlliquiditaetDispo(m_kp, m_dr);

		protected override double MaxKontokorrekt(int thread) => m_dr == null ? 0 : m_dr.GetDR(thread).LastDispoNominal;
	}
}
