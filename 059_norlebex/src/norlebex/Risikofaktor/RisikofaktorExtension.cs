using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.Risikofaktor
{
	/// <summary>
	/// The risk-factor module: documents with it carry the risk-factor inventory (RF.RFI), created
	/// empty when a document lacks it.
	/// </summary>
	[Extension("RF", "Risikofaktoren")]
	public class RisikofaktorExtension : Extension
	{
		public RisikofaktorExtension()
		{
			AddSpecification(new MemberSpecification((string)RF.RFI, typeof(Faktoreninventar), "Faktoreninventar") { AutoCreate = true });
			m_DisplayName = "Risikofaktoren";
		}
	}
}
