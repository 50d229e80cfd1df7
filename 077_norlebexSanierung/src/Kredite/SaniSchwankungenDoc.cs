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
			// Every year draws the restructuring plan adjustments (page SANIANPASSUNG) as triangles, without a normal part.
			Schwankungen s = new Schwankungen();
			SaniAnpassungen a = Document.Get(Basics.DREIECK);
			if (a != null && !a.Disabled)
				foreach (SaniAnpassung an in a.anpassungen)
					s[an.MemberName] = new norlebex.Risiken.Planungsunsicherheit { name = an.MemberName, Dreieck = new norlebex.Risiken.DreieckParameter { minimum = an.minimum, normal = an.normal, maximum = an.maximum } };
			return s;
		} // Normal
	} // SaniSchwankungenDoc
} // norlebex.Sanierung.Kredite
