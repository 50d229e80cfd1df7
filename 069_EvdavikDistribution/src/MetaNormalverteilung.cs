/*
 * Factory registered as "MetaNormal", whose parameters are themselves distributions: ew and
 * DevAbsolute each become a distribution, combined in a MetaNormalDistribution; empty parameters
 * give Constant.Zero.
 */
using Evdavik.DynXML;
using Evdavik.Destiny;
using Evdavik.Controls;

namespace Evdavik.Distribution
{
    #region MetaNormal

	[Distribution("MetaNormal")]
	public class MetaNormalverteilung : DistributionFactory
	{
		public override Illustration CreateIllustration() { return new VerteilungMetaNormal() { Name = Name }; }
		public override IDistributionControl CreateControl() { return new EditorMetaLogNormal(); }
		public override IDistribution CreateDistribution(Illustration fd)
		{
			VerteilungMetaNormal p = (VerteilungMetaNormal)fd;
			if (p.IsEmpty())
				return Constant.Zero;

			return new MetaNormalDistribution(p.ew.CreateDistribution(), p.DevAbsolute.CreateDistribution());
		}
	}
    #endregion MetaNormal
}
