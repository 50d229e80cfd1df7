/*
 * Builds the Rating-Cockpit report as an ordered list of render items. The constructor adds the
 * title, the rating parts, two label cells, the rating table and the overall rating. SetData later
 * fills them by position from the GesamtRatingLight member and from translated texts. Because
 * SetData casts ri[0] to ri[5] to fixed types, the Add order in the constructor and the indexes in
 * SetData must change together.
 */
using System.Drawing;

using Evdavik;
using Evdavik.Services;
using Evdavik.Infrastructure;
using Evdavik.Infrastructure.Attributes;

using Evdavik.Elements;
using Evdavik.Elements.Table;

using Evdavik.Aggr;
using Evdavik.Documents;
// using Evdavik.DBHelpers;
using Evdavik.Render;
// using Evdavik.Render.Figures;

namespace norlebex.Rating
{
	[ReportAttribute("RatingCockpitLight", "Rating-Cockpit-Light")]
	public class RatingCockpitReport : Paragraph
	{
		public RatingCockpitReport()
		{

			RenderInfo ri1 = new LabelRenderInfo(TableStyles.Title);
			// The title always starts on a new page.
			ri1.ForcePageBreakBefore = true;

			TableCell tc = new TableCell();
			tc.CopyProperties(TableStyles.Regular);
			tc.align = ContentAlignment.MiddleCenter;

			TableCell tc2 = new TableCell();
			tc2.CopyProperties(TableStyles.Regular);
			tc2.bold = false;
			// The second label is a smaller, non-bold subline placed directly under the first,
			// with no top padding.
			tc2.fontsize -= 1;
			tc2.align = ContentAlignment.MiddleCenter;
			tc2.TopPadding = 0;

			Add(ri1);	
			Add(new teldarel.rating.RenderGesamtratingTeile());
			Add(new LabelRenderInfo(tc));		
			Add(new LabelRenderInfo(tc2));
			Add(new teldarel.rating.RenderGesamtratingTabelle());
			Add(new teldarel.rating.RenderGesamtratingGesamtrating());
		}

		public override void SetData(Paragraph ri)
		{		

			(ri[0] as LabelRenderInfo).text = "Rating-Cockpit";

			// This is the cached member registered by GesamtRatingExtension. The same object feeds
			// all three rating render items.
			teldarel.rating.BaseRatingData rd = (teldarel.rating.BaseRatingData)Document["GesamtRatingLight"];

			(ri[1] as teldarel.rating.RenderGesamtratingTeile).SetData(rd);

			ILocalizeString loc = Central.Instance.Translator();

			(ri[2] as LabelRenderInfo).text = loc["VC.UBR"];

			// The definition text for individual risk-bearing capacity appears only when the rtf
			// risk option is set. Otherwise the label is kept but left empty, so the indexes stay
			// stable.
			if (SimOptions.RisikoOptions().rtf)
			{
				(ri[3] as LabelRenderInfo).text = loc["VC.DefinitionRisikoratingIndividuelleRisikotragfaehigkeit"];
			}
			else
			{
				(ri[3] as LabelRenderInfo).text = string.Empty;
			}

			(ri[4] as teldarel.rating.RenderGesamtratingTabelle).SetData(rd);
			(ri[5] as teldarel.rating.RenderGesamtratingGesamtrating).SetData(rd);
		}		
	}
}
