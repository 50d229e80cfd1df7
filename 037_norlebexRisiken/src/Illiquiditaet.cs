// Insolvency checks of SimpleConditionComponent: illiquidity (credit line exhausted) and
// over-indebtedness (negative equity), per simulated period.
using System.Collections.Generic;
using Evdavik.Properties;
using Evdavik.Sim;

namespace norlebex.Risiken
{
    /// <summary>Illiquidity check; a document may hold its own (member NORLEBEX.Illiquiditaet).</summary>
    public abstract class AbstractIllquiditaet : Condition
    {
        protected AbstractIllquiditaet() { m_name = "Illiquiditaet"; }
    }

    /// <summary>Illiquid when the bank liabilities exceed the maximum credit line of the plan.</summary>
    public class IlliquiditaetGeneral : AbstractIllquiditaet
    {
        public const string Position = "verbindlichkeitenBankenGesamt";
        protected readonly double m_maxkreditrahmen;
        protected IPropertyAccessor<double> m_acc;
        public IlliquiditaetGeneral(double maxkreditrahmen) { m_maxkreditrahmen = maxkreditrahmen; }
        public override void Initialize(ActionParameter ini) { m_acc = ini.SimTemplate.SafeAccessorOf<double>(Position); }
        public override bool Check(ActionParameter param) => param.simperiod[m_acc] > m_maxkreditrahmen;
        public override void Claim(EffectedPositions ep) => ep.Add(Position, op.R, ushort.MaxValue);
    }

    /// <summary>Over-indebted when the equity is negative.</summary>
    public class UeberschuldungGeneral : Condition
    {
        public const string Position = "eigenkapital";
        protected IPropertyAccessor<double> m_acc;
        public UeberschuldungGeneral() { m_name = "Ueberschuldung"; }
        public override void Initialize(ActionParameter ini) { m_acc = ini.SimTemplate.SafeAccessorOf<double>(Position); }
        public override bool Check(ActionParameter param) => param.simperiod[m_acc] < 0;
        public override void Claim(EffectedPositions ep) => ep.Add(Position, op.R, ushort.MaxValue);
    }

    /// <summary>A condition that can deliver extra results (e.g. the amount by which it was missed).</summary>
    public interface IOptionalResultsProvider
    {
        IEnumerable<ResultRequest> OptionalResults();
        IValueSource<double> GetResult(string name);
    }
}
