/*
 * Registers an extension with one default specification and a display name, and every data object
 * it creates for a document member is the integer 3.
 */
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.Risiken
{
	[Extension("Expert", "Expertensystem")]
	public class ExpertExtension : Extension
	{
		public ExpertExtension()
		{
			AddSpecification(RI.Expert.DefaultSpecification("ExpertLevel"));
			m_DisplayName = "TELDAREL Expert";
		}

		public override object CreateDataObject(IWritableDocument doc, IDocumentMemberSpecification m)
		{
			return 3;
		}

	}

}
