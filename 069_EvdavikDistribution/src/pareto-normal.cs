/*
 * Three factories: "normalpareto" combines a normal part (EW, absolute deviation) with a Pareto
 * part (potenz, grenze), "pareto" uses only potenz and grenze, and "MetaParetoNormal" takes all
 * four as distributions of their own. Each returns Constant.Zero for empty parameters.
 */
namespace Evdavik.Distribution
{
    #region Stoss
    [Distribution("normalpareto")]
    public class NormalParetoVerteilung : DistributionFactory
    {
        public override Illustration CreateIllustration() {return new IllustrateNormalPareto() { Name = Name };}

        public override IDistributionControl CreateControl() { return new EditorParetoNormal(); }

        public override Evdavik.Destiny.IDistribution CreateDistribution(Illustration fd)
        {
            IllustrateNormalPareto p = (IllustrateNormalPareto)fd;
            if (p.IsEmpty())
                return Evdavik.Destiny.Constant.Zero;

            return new Destiny.SchadensverteilungParetoNormal(p.EW, p.GetDevAbsolute(), p.potenz, p.grenze);
        }
    }
	#endregion

	[Distribution("pareto")]
	public class ParetoVerteilung : DistributionFactory
	{
		public override Illustration CreateIllustration() { return new IllustratePareto() { Name = Name }; }

		public override IDistributionControl CreateControl() { return new EditorPareto(); }

		public override Evdavik.Destiny.IDistribution CreateDistribution(Illustration fd)
		{
			IllustratePareto p = (IllustratePareto)fd;
			if (p.IsEmpty())
				return Evdavik.Destiny.Constant.Zero;

			// potenz is passed as Beta and grenze as Alpha.
			return new Destiny.ParetoDistribution { Beta = p.potenz, Alpha = p.grenze };
		}
	}

    #region MetaStoss
	[Distribution("MetaParetoNormal")]
	public class MetaNormalParetoNormalVerteilung : DistributionFactory
	{
		public override Illustration CreateIllustration() { return new VerteilungMetaParetoNormal() { Name = Name }; }
		public override IDistributionControl CreateControl() { return new EditorMetaParetoNormal(); }
		public override Evdavik.Destiny.IDistribution CreateDistribution(Illustration fd)
		{
			VerteilungMetaParetoNormal p = (VerteilungMetaParetoNormal)fd;
			// Besides an empty illustration, a missing potenz or grenze also yields zero, since
			// each of the four parameters is turned into its own distribution.
			if (p.IsEmpty() || p.potenz == null || p.grenze == null)
				return Evdavik.Destiny.Constant.Zero;

			return new MetaParetoNormalDistribution(p.ew.CreateDistribution(), p.DevAbsolute.CreateDistribution(), p.potenz.CreateDistribution(), p.grenze.CreateDistribution());
		}
	}
    #endregion MetaStoss
}
