using Evdavik.Aggr;
using Evdavik.BaseData;
using Evdavik.Documents;

namespace norlebex.Sanierung.Kredite
{
	public class SaniSchwankungenDoc : SchwankungenDocument
	{
		//------------------------------------------------------------

		public SaniSchwankungenDoc(IDocument doc)
			: base(doc)
			{} // ctor

		//------------------------------------------------------------

		public override Schwankungen Normal(int year)
		{
			// Every year gets an empty fluctuation set.
			return new Schwankungen();
		} // Normal
	} // SaniSchwankungenDoc
} // norlebex.Sanierung.Kredite
