/*
 * Assembles the overall-rating report page from six renderers: a title label, the parts chart, two
 * rating matrices and two overall-rating title tables. SetData builds the rating parts in a fixed
 * order, and later parts combine earlier ones by list index. It then hands each renderer its data
 * by position, so the order of the constructor's Add calls and these indices must stay in step.
 */
using Evdavik.Aggr;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Render;
using Evdavik.Elements.Table;
using Evdavik.Services;
using System.Collections.Generic;
using System.Linq;
using teldarel.MJPlanung;
using Evdavik;

namespace norlebex.gesamtrating
{
    [Report("GesamtratingProjekt", "GesamtratingProjekt")]
    public class ReportGesamtrating : Paragraph
    {
        /// <summary>
        /// SetData addresses these as ri[0] to ri[5] in this order.
        /// </summary>
        public ReportGesamtrating()
        {
            this.Add(new Risiken.LabelRenderNoCopy(TableStyles.Title) { ForcePageBreakBefore = true });
            this.Add(new RenderGesamtratingTeile());
            this.Add(new RenderGesamtratingTabelle());
            this.Add(new RenderGesamtratingTabelle());
            this.Add(new RenderGesamtratingGesamtrating());
            this.Add(new RenderGesamtratingGesamtrating());
        }

        public override void SetData(Paragraph ri)
        {
            // Of this object, only the name of its scale is used below.
            var rd = new RatingDataGesamtrating(Document, BaseGesamtRating.CreateGesamtRating());
            RDoc doc = new RDoc(Document);
            var f = Document.Findings();
            var i = Document.ACParam();
            var iv = Document.Risikoinventar();

            // List order: 0 qualitative, 1 financial, 2 future potential, 3 risks, 4 direct, 5
            // part rating, 6 and 7 overall ratings.
            var list = new List<IRatingPart>();

            list.Add(new QualitativesRating(Document));
            list.Add(new FinanzratingMW(Document));
            // At this point list.ToArray() holds only the two entries already added.
            list.Add(new ZukunftspotentialRating(list.ToArray(), new Evdavik.Documents.SafeWrap<teldarel.data.Zukunftspotential>(Document, "TELDAREL.ZPE").Content));
            list.Add(new RisikenAusRelevanz(iv.Risiken, SimOptions.RisikoOptions()));
            list.Add(new DirektRating(f, i.AbortCondition, 0, doc.planungen[0].bezeichnung));

            // Mit MW
            list.Add(new Teilrating(FinanzratingFunction.rconstants.RatingMatrix[0], list[2], list[3]));
            // This entry combines the direct rating with the part rating at index 5 through the
            // second matrix. Index 7 uses the same two inputs without a matrix.
            list.Add(new Gesamtrating(FinanzratingFunction.rconstants.RatingMatrix[1], list[4], list[5]));
            list.Add(new Gesamtrating2(list[4], list[5]));


            ((ri[0] as LabelRenderInfo).text) = string.Format(Central.Instance.Translator()["Gesamtrating.Ist"],
                doc.Jahresabschluesse.letzter().bezeichnung);

            (ri[1] as RenderGesamtratingTeile).SetData(list.GetRange(0, 3));

            // Mit MW
            (ri[2] as RenderGesamtratingTabelle).SetData(list[2], list[3], FinanzratingFunction.rconstants.RatingMatrix[0]);
            (ri[3] as RenderGesamtratingTabelle).SetData(list[4], list[5], FinanzratingFunction.rconstants.RatingMatrix[1]);


            // The scale is matched by name. If none matches, renderers 4 and 5 keep a null scale,
            // and their RenderTable throws.
            var scale = FinanzratingFunction.rconstants.RatingScales.Where(x => x.name == rd.Scale.name).FirstOrDefault();
            // Both title renderers receive list[5], the part rating.
            if (scale != null)
            {
                (ri[4] as RenderGesamtratingGesamtrating).SetData(list[5], scale);
                (ri[5] as RenderGesamtratingGesamtrating).SetData(list[5], scale);
            }
        }
    }
}
