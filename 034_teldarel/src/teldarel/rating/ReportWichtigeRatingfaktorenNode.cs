/*
 * A report node renders the important rating factors on screen and in print. OnSetDocument wraps
 * the document in an RDoc, which Printable reads to build a cockpit rating. The screen renderer is
 * created lazily once and refilled from the document in ToForm, while printing builds a fresh,
 * filled renderer each time.
 */
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseCtrl;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Services;

namespace teldarel.rating
{
    [Node("WIRF","Wichtige Ratingfaktoren"),
     Help("R9.html")]
    public class ReportWichtigeRatingfaktorenNode : PrintableRenderedNode
    {
        protected RDoc data;
        RenderWichtigeRatingFaktoren rgs = null;

        public override Paragraph CreateRenderInfo(bool printing)
        {
            if (printing)
            {
                RenderWichtigeRatingFaktoren printable = new RenderWichtigeRatingFaktoren();
                printable.SetData(base.m_document);
                return new Paragraph(printable, this);
            }
            else
            {
                if (rgs == null)
                    rgs = new RenderWichtigeRatingFaktoren();
                return new Paragraph(rgs, this);
            }
        }
        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            data = new RDoc(base.m_document);
        }

        public override bool Printable(ref string comment)
        {
            RatingDataCockpit ti = new RatingDataCockpit(data.doc, BaseGesamtRating.CreateGesamtRating());
            // If the caller passes a non-null comment and any of the four figures is NaN, the
            // comment becomes the translated empty-rating text. The node still reports itself
            // printable.
            if (comment != null && ( float.IsNaN(ti.Finanzkennzahlen) | float.IsNaN(ti.erfolgspotentiale) | float.IsNaN(ti.branchen) | float.IsNaN(ti.bankbeziehung) ) )
                comment = _CentralServices.Translator(Central.Instance)["Rating.Empty"];
            return true;
        }
        public override void SetData(Paragraph ri)
        {
        }

        public override void ToForm()
        {
            base.Form.Cursor = System.Windows.Forms.Cursors.WaitCursor;
            // This relies on rgs having been created by an earlier CreateRenderInfo(false) call.
            rgs.SetData(m_document);
            base.Form.Cursor = System.Windows.Forms.Cursors.Default;
            base.ToForm();
        }
    }
}
