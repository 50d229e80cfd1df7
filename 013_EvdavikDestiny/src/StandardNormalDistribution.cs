/*
 * Standard normal draws that ignore the inherited mean and sigma: each path maps a uniform number
 * or a given level through qnorm, and DrawLocked keeps the generator locked during the transform
 * as well.
 */
namespace Evdavik.Destiny
{
	public class StandardNormalDistribution : NormalDistribution
	{
		public override double DrawLocked()
		{
			lock (m_Generator)
			{
				return norm.qnorm(m_Generator.NextDouble());
			}
		}
		public override double Draw() => norm.qnorm(m_Generator.NextDouble());
        public override double Draw(double niveau) => norm.qnorm(niveau);
    }
}
