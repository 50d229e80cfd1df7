/*
 * Declares a read-only view of a document's branche, groesse, years and currency, plus a year
 * comparison.
 */
using Evdavik.Documents;
using teldarel.data;
using Evdavik.Properties;
using Evdavik.Formatting;

namespace norlebex.uprofil
{
	public interface JDoc
	{
		int branche { get; }
		int groesse { get; }
		PropertyProvider[] jahre { get; }
		INumberConvertible<double> currency { get; }
		double AbstandLetzteZweiJahre { get; }
		PropertyProvider CompareTo(PropertyProvider year);
	}
}
