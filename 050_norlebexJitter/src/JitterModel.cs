/*
 * Plain data read from the document: named factors with their distribution definition, the target
 * impacts, and an optional sparse correlation between the factors.
 */
using Evdavik.Documents;
using Evdavik.Aggr;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Distribution;
using Evdavik.Matrix;

namespace norlebex.Jitter
{
	public class Uncertainty
	{
		public string Name { get; set; }
		public Cabinet Def { get; set; }
	}

	public class Jitter
	{
		public Uncertainty[] Faktoren { get; set; }
		public RFWirkung[] Wirkungen { get; set; }

		public SparseMatrix Korrelation { get; set; }
	}
}
