using Evdavik.Properties;

namespace Evdavik.Sim.Conditions
{
	/// <summary>
	/// Illiquidity check of a simulated year: the total bank liabilities (position
	/// verbindlichkeitenBankenGesamt) exceed the credit line the subclass computes. As a condition
	/// it reports the illiquidity, as a double source the credit line.
	/// </summary>
	public abstract class AbstractIllquiditaet : Condition, IValueSource<double>
	{
		public const string Verbindlichkeiten = "verbindlichkeitenBankenGesamt";
		protected IPropertyAccessor<double> i_Verbindlichkeiten;

		protected AbstractIllquiditaet() { m_name = "Illiquiditaet"; }

		/// <summary>The highest bank liabilities the credit line allows in the year.</summary>
		public abstract double MaxGesamtBankverbindlichkeiten(int thread, PropertyProvider simjahr);

		public abstract IValueSource<double> CloneDoubleSource();

		public override void Initialize(ActionParameter param)
		{
			i_Verbindlichkeiten = param.SimTemplate.SafeAccessorOf<double>(Verbindlichkeiten);
		}

		public override void Claim(EffectedPositions ep)
		{
			ep.Add(Verbindlichkeiten, op.Read, 0xffff);
		}

		/// <summary>True when the bank liabilities are above the credit line.</summary>
		public override bool Check(ActionParameter param) => param.simperiod[i_Verbindlichkeiten] > MaxGesamtBankverbindlichkeiten(param.Thread, param.simperiod);

		double IValueSource<double>.GetValue(ActionParameter param) => MaxGesamtBankverbindlichkeiten(param.Thread, param.simperiod);

		IValueSource<double> IValueSource<double>.Clone() => CloneDoubleSource();
	}

	/// <summary>Illiquid when the bank liabilities exceed a fixed credit line (the plan's maximum).</summary>
	public class IlliquiditaetGeneral : AbstractIllquiditaet
	{
		private readonly double m_max;
		public IlliquiditaetGeneral(double maxkreditrahmen) { m_max = maxkreditrahmen; }
		public override double MaxGesamtBankverbindlichkeiten(int thread, PropertyProvider simjahr) => m_max;
		public override IValueSource<double> CloneDoubleSource() => new IlliquiditaetGeneral(m_max);
	}

	/// <summary>Over-indebtedness: the equity (position eigenkapital) of the year is negative.</summary>
	public class UeberschuldungGeneral : Condition
	{
		public const string Eigenkapital = "eigenkapital";
		private IPropertyAccessor<double> i_ek;
		public UeberschuldungGeneral() { m_name = "Ueberschuldung"; }
		public override bool Check(ActionParameter param) => param.simperiod[i_ek] < 0;
		public override void Initialize(ActionParameter param) { i_ek = param.SimTemplate.SafeAccessorOf<double>(Eigenkapital); }
		public override void Claim(EffectedPositions ep) { ep.Add(Eigenkapital, op.Read, 0xffff); }
	}
}
