/*
 * Typed accessors for risk-factor entries: each one passes a fixed key from RF to the generic Get
 * of a document or simulation context and returns the stored object under the requested type.
 */
using Evdavik.Documents;
using Evdavik.Sim;
using norlebex.Risikofaktor;

namespace Evdavik.Services
{
	public static class _RFExtensionMember
	{
		public static RFUserDefinition RFUserdefined(this IReadonlyDoc doc)
		{
			return doc.Get<RFUserDefinition>(RF.UDF);
		}
		
		public static Matrix.SparseMatrix RFPlanannahmen(this IReadonlyDoc doc)
		{
			return doc.Get<Matrix.SparseMatrix>(RF.Plan);
		}
		public static RFResultLabel RFLabel(this IReadonlyDoc doc)
		{
			return doc.Get<RFResultLabel>(RF.Label);
		}
		public static Faktoreninventar RisikofaktorenInventar(this IReadonlyDoc doc)
		{
			return doc.Get<Faktoreninventar>(RF.RFI);
		}
        /// <summary>
        /// Unlike the accessors above, these two read from a SimulationContext rather than an
        /// IReadonlyDoc.
        /// </summary>
        public static IThreadedFaktoreninventar TFI(this SimulationContext ctx)
        {
            return ctx.Get<IThreadedFaktoreninventar>(RF.TFI);
        }
        public static string RFCode(this SimulationContext ctx)
        {
            return ctx.Get<string>(RF.Code);
        }
    }
}
