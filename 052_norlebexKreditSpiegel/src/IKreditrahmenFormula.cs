/*
 * Contract for a formula that returns one double computed from a PropertyProvider.
 */
using Evdavik.Properties;

namespace norlebex.KreditSpiegel
{
    public interface IKreditrahmenFormula
    {
		double Formula(PropertyProvider j);

    }
}
