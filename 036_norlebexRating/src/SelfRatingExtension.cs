/*
 * Registers the document member RAPRO.Selfrating of type SelfRatingData. The rating members and
 * the self-rating form read this entry.
 */
using Evdavik.Infrastructure.Attributes;

using Evdavik.Documents;

namespace norlebex.Rating
{
	[ExtensionAttribute("Self-Rating", "Selbsteinschätzung")]
	public class SelfRatingExtension : Extension
	{
		public SelfRatingExtension() : base()
		{
			AddSpecification(new MemberSpecification("RAPRO.Selfrating", typeof(SelfRatingData), "Selfrating"));
			m_DisplayName = "NORLEBEX Selbsteinschätzung";
		}
	}
}
