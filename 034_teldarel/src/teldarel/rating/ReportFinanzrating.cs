/*
 * Report that pairs the current financial-ratio rating with the planned one, followed by a centred
 * text line giving a currency amount derived from the two. The constructor fixes the order of the
 * parts, and SetData addresses them by that order: index 0 is the current rating, 1 the plan and 2
 * the label.
 */
using System;
using teldarel.data;
using teldarel.MJPlanung;
using norlebex.uprofil;

using Evdavik.Aggr;
// using Evdavik.Attributes;
using Evdavik.BasicApp;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using Evdavik.Services;

using Evdavik.Elements.Table;

namespace teldarel.rating
{
	[Report
	(
		"GesamtFinanzrating", "Gesamt-Finanzrating + Ratingprognose"
	)]
	public class ReportFinanzrating : Paragraph
	{
		public ReportFinanzrating() : base()
		{
			Add
			(
				new RenderFinanzkennzahlenrating()
			);

			Add
			(
				new RenderFinanzkennzahlenrating()
			);

			Add (
				new LabelRenderInfo (
					new TableCell ()
					{
						align = System.Drawing.ContentAlignment.MiddleCenter,
						fontsize = 10
					}
					)
				);
		}

		#region implementation

		public override void
		SetData(Paragraph ri)
		{
			RDoc rdoc = new RDoc(Document);

			var rating = Document.Get(UP.Finanzkennzahlen);
			var planung = Document.Get(UP.FinanzkennzahlenPlanung);

			// Both ratings go through R15_To_P. The label amount is the bank liabilities of the
			// first planning times (plan minus current) of these values. For example, 1,000,000
			// times (0.02 - 0.03) gives -10,000, which is formatted as currency and inserted into
			// the FR.Aenderung text.
			var pp_ist = BaseRatingData.R15_To_P((float)rating.Rating());
			var pp_plan = BaseRatingData.R15_To_P((float)planung.Rating());

			IResultPositionLabel resultPositionLabel = ri.Document.Culture();
			var loc = _CentralServices.Translator(Central.Instance);

			// Param. 1 = Finanzrating, 2 = RatingPrognose
			(ri[0] as RenderFinanzkennzahlenrating).SetData(rating, resultPositionLabel, loc["Finanzrating"]);
			(ri[1] as RenderFinanzkennzahlenrating).SetData(planung, resultPositionLabel, loc["RatingPrognose"]);

			(ri[2] as LabelRenderInfo).text = String.Format(
					loc["FR.Aenderung"],
					rdoc.currency.Format(rdoc.planungen[0]["verbindlichkeitenBanken"]*(pp_plan - pp_ist), false)
				);
		}

		#endregion
	}
}
