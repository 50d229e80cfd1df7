/*
 * Report that shows the overall rating twice, first for the latest annual accounts and then for
 * the first planning. Each block consists of a title label, the parts table and the overall rating
 * box. The first label forces a page break before the report, and the plan block follows without
 * one. SetData fills entries 0 to 2 from the actual rating and entries 3 to 5 from the planned
 * one, matching the Add order.
 */
using Evdavik.Aggr;
// using Evdavik.Attributes;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using norlebex.Risiken;
using Evdavik.Render;
// using Evdavik.Render.Page;
using Evdavik.Services;

using Evdavik.Elements.Table;

namespace teldarel.rating
{
	[Report
	(
		"Gesamtrating", "Gesamtrating"
	)]
	public class ReportGesamtrating : Paragraph
	{
		public ReportGesamtrating() :
			base()
		{
			base.Add ( new LabelRenderNoCopy( TableStyles.Title ) { ForcePageBreakBefore = true } );
			Add ( new RenderGesamtratingTeile() );
			Add ( new RenderGesamtratingGesamtrating() );

            Add(new LabelRenderNoCopy(TableStyles.Title));
            Add(new RenderGesamtratingTeile());
            Add(new RenderGesamtratingGesamtrating());
        }

		public override void
		SetData(Paragraph ri)
		{
			RatingData rd0;

			// A RatingData stored in the document under this member name takes precedence;
			// otherwise a new rating is computed from the document.
			if ( Document.Member.ContainsKey( "GesamtRatingLight" ) )
				rd0 = (RatingData) Document ["GesamtRatingLight"];
			else
				rd0 = new RatingDataGesamtrating( Document, BaseGesamtRating.CreateGesamtRating() );

			RatingData rd1;

			if ( Document.Member.ContainsKey( "GesamtRatingLightPlanung" ) )
				rd1 = (RatingData) Document ["GesamtRatingLightPlanung"];
			else
				rd1 = new RatingDataGesamtratingPlanung( Document, BaseGesamtRating.CreateGesamtRating() );

			RDoc rdoc = new RDoc( Document );

			( (LabelRenderInfo) ri [0] ).text = string.Format( _CentralServices.Translator(Central.Instance)["Gesamtrating.Ist"], rdoc.Jahresabschluesse.letzter().bezeichnung );

			( (RenderGesamtratingTeile) ri [1] ).SetData( rd0 );
			( (RenderGesamtratingGesamtrating) ri [2] ).SetData( rd0 );

			( (LabelRenderInfo) ri [3] ).text = string.Format( _CentralServices.Translator(Central.Instance)["Gesamtrating.Plan"], rdoc.planungen [0].bezeichnung );

			( (RenderGesamtratingTeile) ri [4] ).SetData( rd1 );
			( (RenderGesamtratingGesamtrating) ri [5] ).SetData( rd1 );

		}
	}
}
