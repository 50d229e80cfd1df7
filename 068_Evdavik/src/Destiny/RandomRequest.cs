/*
 * Three IRandomRequest adapters: two take a fresh draw from a distribution, the second through
 * DrawLocked, and the third returns the value held at a fixed dispensation index.
 */
namespace Evdavik.Destiny {
	public class DistributionRequest : IRandomRequest {
		private readonly IDistribution m_dist;

		public DistributionRequest(IDistribution dist) {
			m_dist = dist;
			}

		public double Draw() {
			return m_dist.Draw();
			}
		}

	public class LockedDistributionRequest : IRandomRequest {
		private readonly IDistribution m_dist;

		public LockedDistributionRequest(IDistribution dist) {
			m_dist = dist;
			}

		public double Draw() {
			return m_dist.DrawLocked();
			}
		}

	public class DispensationRequest : IRandomRequest {
		private readonly IDispensation m_sample;
		private readonly Int<Dispenser> m_index;

		public DispensationRequest(IDispensation sampler, Int<Dispenser> index) {
			m_sample = sampler;
			m_index = index;
			}

		/// <summary>
		/// Nothing is drawn here; the result changes only when something else writes that slot.
		/// </summary>
		public double Draw() {
			return m_sample[m_index];
			}
		}
}
