/*
 * Chooses the simulation's document: alternatives below MaxAlternatives - 1 read context entry
 * "doc" plus their number, others get the main document.
 */
using Evdavik.Sim;
using Evdavik.Aggr;
using Evdavik.Documents;

namespace norlebex.Holding
{
	public class RFConditionComponent:norlebex.Divers.RFConditionComponent
	{
		protected override IDocument GetDocument(SimSetup setup, AlternativePeriod ini)
		{
			if(ini.Alternative < setup.MaxAlternatives -1)
				return (IDocument)setup.Context["doc" + ini.Alternative.ToString()];
			else
				return setup.Context.Get<IDocument>(Ctx.Document);
		
		}
	}
}
