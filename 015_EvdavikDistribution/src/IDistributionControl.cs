/*
 * Declares a control that takes an Illustration and a NumberFormatCluster.
 */
using teldarel.common;

namespace Evdavik.Distribution
{
	public interface IDistributionControl
	{
		void SetParameter(Illustration param,NumberFormatCluster nfc);
	}
}
