/*
 * Report node that builds its paragraph from the report template registered under Report or, if
 * none exists, from its own CreateRenderInfo. It then copies its Content column selection into
 * every RenderFinanzkennzahlenrating statement before wrapping the paragraph in a Report.
 */
namespace norlebex.uprofil
{
	using System.Windows.Forms;

	using Evdavik;
	using Evdavik.Aggr;
	using static Evdavik.Central;
	using Evdavik.Render;
	using Evdavik.Nodes;
	using Evdavik.Aggr.Charts;
	using Evdavik.Infrastructure;
	using Evdavik.Infrastructure.Attributes;
	using Evdavik.Documents;

	using teldarel.data;
	using teldarel.MJPlanung;

	[Node("RatingPrognose","Rating-Prognose")]
	public class RatingPrognoseNode : ReportNode
	{
		[NodeSwitch("Spaltenauswahl")]
		public ReportSingleFinanzkennzahlenratingNode.ContentDisplay Content
		{
			get;
			set;
		}

		public override Report GetReport(ParagraphCreationArguments args)
		{
			var r = Paragraphs.GetItem(Report);
			
			var p = r != null ? r.CreateParagraph(args) : this.CreateRenderInfo(args.Printing);
			var l = p.Statements();

			for (int i = 0; i < l.Length; i++)
			{
				if (l[i] is RenderFinanzkennzahlenrating)
				{
					var k = (RenderFinanzkennzahlenrating) l[i];

					k.Content = Content;
				}
			}

			return new Report(p);
		}
	}
}
