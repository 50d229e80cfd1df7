/*
 * Draws a single framed title table showing the overall rating class, with an optional small
 * centred row for the rating scale's name. SetData must supply both the rating part and the scale
 * before RenderTable runs. RenderTable builds a fresh TableDef on every call and then draws it.
 */
using Evdavik.Elements.Table;
using Evdavik.Services;
using System;
using System.Drawing;


namespace norlebex.gesamtrating
{
    public class RenderGesamtratingGesamtrating : Evdavik.Render.TableRenderInfo
    {
        protected teldarel.data.RatingScale scale = null;
        protected IRatingPart gesamt = null;
        public RenderGesamtratingGesamtrating()
        {
            HorzCenterOnPage = true;
            padding.Bottom = 40;
            padding.Top = 40;
        }

        public override void RenderTable(Evdavik.Render.RenderLayoutArgs r)
        {
            // Only the scale is checked here, so the exception comes up whenever SetData was never
            // called or was given a null scale.
            if (scale == null)
                throw new ArgumentNullException("RenderGesamtRatingGesamtRating-scale");

            table = new TableDef
            {
                fontsize = 14,
                CellPadding = 5
            };
            var ls = Evdavik.Central.Instance.Translator();

            var row = table.AddRow();
            row.AddCell(ls["Gesamtrating.Heading"]).align = ContentAlignment.MiddleRight;
            // The part's internal value is converted with R15_To_P and then classified on the
            // scale. If Classify returns null, the null-conditional leaves the cell text null.
            string rating = scale.Classify(BaseRatingData.R15_To_P((float)gesamt.InternalValue))?.rating;
            row.AddCell(rating).bold = true;
            row.AddCell();

            // The title style is copied after the heading row exists, so it applies to the table
            // as built so far.
            table.CopyProperties(TableStyles.Title);

            // The name row is added only when the scale has a non-empty name.
            if (scale.name != "")
            {
                row = table.AddRow();
                var cell = row.AddCell(scale.name);
                cell.fontsize = 8.25f;
                cell.align = ContentAlignment.MiddleCenter;
                // The heading row has three cells, so the span is 3.
                cell.colspan = 3;
                row.CellPadding = 1;
            }

            table.BoxFrame = new Pen(Color.DarkBlue, 2);
            table.Render(r.g);
        }

        public void SetData(IRatingPart gesamt, teldarel.data.RatingScale scale)
        {
            this.scale = scale;
            this.gesamt = gesamt;
        }
    }
}
