/*
 * Declares the Jitter extension and registers its document member, keyed "VC.JITTER", with a
 * default specification.
 */
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.Jitter
{
	[Extension("Jitter", "Jitter")]
	public class JitterExtension : Extension
	{
		public readonly static DocMbr<Jitter> JITTER = "VC.JITTER";

		public JitterExtension()
		{
			m_DisplayName = "Jitter";

			AddSpecification(JITTER.DefaultSpecification("Jitter"));
		}
	}
}
