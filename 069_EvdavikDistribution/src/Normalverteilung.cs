/*
 * Factory registered as "normal": fixed parameters yield a constant for allocator and distribution
 * alike (Constant.Zero when EW is 0), otherwise a normal distribution with Mu = EW and Sigma =
 * absolute deviation.
 */
using Evdavik.DynXML;
using Evdavik.Destiny;
using Evdavik.Controls;

namespace Evdavik.Distribution
{
    [Distribution("normal")]
    public class Normalverteilung : DistributionFactory
    {
        public override Illustration CreateIllustration() {return new IllustrateNormal() { Name = Name }; }
		public override IDistributionControl CreateControl() { return new EditorNormal(); }
		public override IAllocator CreateAllocator(Illustration fd)
		{
			IllustrateNormal p = (IllustrateNormal)fd;
			if (p.IsFix())
			{
				if (p.EW == 0)
					return Constant.Zero;
				return new Constant(p.EW);
			}

			// The allocator gets the distribution plus EW and the deviation again as separate
			// arguments.
			return new NormalAllocation(new NormalDistribution() { Mu = p.EW, Sigma = p.GetDevAbsolute() }, p.EW, p.GetDevAbsolute());
		}

		public override IDistribution CreateDistribution(Illustration fd)
		{
			IllustrateNormal p = (IllustrateNormal)fd;
			if (p.IsFix())
			{
				if (p.EW == 0)
					return Constant.Zero;
				return new Constant(p.EW);
			}

			return new NormalDistribution() { Mu = p.EW, Sigma = p.GetDevAbsolute() };
		}
	}
}
