using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.Risikofaktor
{
	/// <summary>
	/// The risk-factor module: documents with it carry the risk-factor inventory (RF.RFI) and the
	/// factors' plan assumptions (RF.Plan) and the user-defined factors (RF.UDF), created empty when a document lacks them.
	/// </summary>
	[Extension("RF", "Risikofaktoren")]
	public class RisikofaktorExtension : Extension
	{
		public RisikofaktorExtension()
		{
			AddSpecification(new MemberSpecification((string)RF.RFI, typeof(Faktoreninventar), "Faktoreninventar") { AutoCreate = true });
			// the plan assumptions of the factors per plan year (RFPlanannahmenNode edits them, RFComponent reads them)
			AddSpecification(new MemberSpecification((string)RF.Plan, typeof(Evdavik.Matrix.SparseMatrix), "RFPlanannahmen") { AutoCreate = true });
			// the user-defined factors (RFUserDefinedNode edits them, RFListClass lists them with the inventory's)
			AddSpecification(new MemberSpecification((string)RF.UDF, typeof(RFUserDefinition), "RFUserDefinition") { AutoCreate = true });
			m_DisplayName = "Risikofaktoren";
		}
	}
}
