/*
 * Factory registered as "MetaLogNormal": creates VerteilungMetaLogNormal parameters, reads them as
 * IllustrateLogNormal, and returns Constant.Zero when empty, else a log-normal distribution from
 * EW and absolute deviation.
 */
using Evdavik.DynXML;
using Evdavik.Destiny;
using Evdavik.Controls;

namespace Evdavik.Distribution
{
    #region MetaLogNormal

	[Distribution("MetaLogNormal")]
	public class MetaLogNormalverteilung : DistributionFactory
	{
		public override Illustration CreateIllustration() { return new VerteilungMetaLogNormal() { Name = Name }; }
		public override IDistributionControl CreateControl() { return new EditorMetaLogNormal(); }
		public override IDistribution CreateDistribution(Illustration fd)
		{
			IllustrateLogNormal p = (IllustrateLogNormal)fd;
			if (p.IsEmpty())
				return Constant.Zero;

			return new LogNormalDistribution(p.EW, p.GetDevAbsolute());
		}
	}
    #endregion MetaLogNormal
}
