/*
 * Contract for a control that takes an Illustration and a number-format cluster.
 */
using Evdavik.Destiny;

namespace Evdavik.Distribution 
{
    public interface IDistributionControl
    {
        void SetParameter(Illustration param, teldarel.common.INumberFormatCluster nfc);
    }
}
