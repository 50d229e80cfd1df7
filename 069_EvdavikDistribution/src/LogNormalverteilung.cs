/*
 * Factory registered as "lognormal": fixed parameters give a constant, Constant.Zero when EW is 0,
 * otherwise a log-normal distribution from EW and the absolute deviation.
 */
using Evdavik.DynXML;
using Evdavik.Destiny;
using Evdavik.Controls;

namespace Evdavik.Distribution
{
    [Distribution("lognormal")]
    public class LogNormalverteilung : DistributionFactory
    {
        public override Illustration CreateIllustration() {return new IllustrateLogNormal() { Name = Name }; }
		public override IDistributionControl CreateControl() { return new EditorLogNormal(); }
		public override IDistribution CreateDistribution(Illustration fd)
		{
			IllustrateLogNormal p = (IllustrateLogNormal)fd;
			if (p.IsFix())
			{
				if (p.EW == 0)
					return Constant.Zero;
				return new Constant(p.EW);
			}

			return new LogNormalDistribution(p.EW, p.GetDevAbsolute());
		}
	}
}
