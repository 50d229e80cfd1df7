/*
 * Two printable report nodes that render financial-ratio ratings. ReportIKRatingNode covers all
 * actual and planned statements together, while ReportSingleBilanzratingNode covers one statement
 * handed to it through IJahresabschlussChild. Both give the first render info a JJdoc built from
 * the currency, the statements and the company's size and industry index. Each hides itself when
 * GewichteFinanzrating disables its section.
 */
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Nodes;
using Evdavik.Documents;
using Evdavik.Render;
using Evdavik.Services;
// (unused) using App = Evdavik.App;
using teldarel.data;
// (unused) using SIDS = Evdavik.Infrastructure.Dynamics.Serialization;
using SAC = Evdavik.Aggr.Allg;

namespace norlebex.FinanzNav
{
    [Evdavik.Infrastructure.Attributes.Node("IKRating", "IKRating")]
    public class ReportIKRatingNode : PrintableRenderedNode
    {
        private  SafeWrap<Jahresabschluesse> ist;
        private  SafeWrap<Jahresabschluesse> plan;
        private  SafeWrap<Allgemeines> allg;
        private  SafeWrap<Evdavik.Formatting.INumberConvertible<double>> currency;

        public ReportIKRatingNode() 
        {
            // Hidden when the current rating weights turn the rating section off.
            if (GewichteFinanzrating.CurrentInstance.DisableRatingSection)
                SetAttribute("Hidden", true);
        }

        public override Control control()
        {
            // After the base form is built, the background image is cleared and the form is
            // painted white.
            base.control();
            Form.BackgroundImage = null;
            Form.BackColor = System.Drawing.Color.White;
            return Form;
        }
        
        public override Paragraph CreateRenderInfo(bool printing)
        {
            return new Paragraph(
                new RenderFinanzkennzahlenrating(), this);
        }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();
            // The wrappers are rebound whenever the document changes, and SetData reads their
            // current content.
            ist = JA.ISTJAHRESABSCHLUESSE.Wrap(m_document);
            plan = JA.PLANJAHRESABSCHLUESSE.Wrap(m_document);
            allg = UP.Allgemeines.Wrap(m_document);
            currency = SAC.CURRENCY.Wrap(m_document);
        }

        public override void SetData(Paragraph ri)
        {
            // Actual statements come first, then plan statements, so the tree holds them in that
            // order.
            var ja = ist.Content.ItemArray.Concat(plan.Content.ItemArray);
            var prop_jja = new norlebex.uprofil.JJdoc(currency.Content, new norlebex.uprofil.JTree(ja), allg.Content.groesse, allg.Content.branchenindex);

            ((norlebex.uprofil.RenderJahresabschluesse)ri[0]).SetData(prop_jja);
        }
    }


    [Evdavik.Infrastructure.Attributes.Node("IKBilanzrating", "IK-Bilanzrating")]
    public class ReportSingleBilanzratingNode : PrintableRenderedNode, norlebex.uprofil.IJahresabschlussChild
    {
        private Jahresabschluss ja;
        private string JAID { get; set; }

        
        public ReportSingleBilanzratingNode() 
        {
            if (GewichteFinanzrating.CurrentInstance.DisablePerYear)
                SetAttribute("Hidden", true);
        }

        public override Paragraph CreateRenderInfo(bool printing)
        {
            return new Paragraph(new ReportIKRating(), this);
        }

        public override bool Printable(ref string comment) => true;


        public override void SetData(Paragraph r)
        {
            var allg = m_document.Get(UP.Allgemeines);
            var currency =  m_document.Currency();
            ((norlebex.uprofil.RenderJahresabschluesse)r[0]).SetData(new norlebex.uprofil.JJdoc(currency, new norlebex.uprofil.JTree(ja), allg.groesse, allg.branchenindex));
        }

        public override string FullName
        {
            // Appends the held statement's year, so each per-statement node gets its own name.
            get { return base.FullName + " " + Jahresabschluss.jahrgang; }
        }

        private Jahresabschluss Jahresabschluss
        {
            get { return ja; }
            set 
            { 
                // Setting a statement re-renders the form only when one already exists.
                ja = value; 
                Form?.render(); 
            }
        }


        /// <summary>
        /// Combines JAID and NodeName, so nodes for different statements keep distinct IDs.
        /// </summary>
        public override NodeID NodeUniqueID => new NodeID($"#JA#\\\\{JAID}\\\\{NodeName}");

        Jahresabschluss norlebex.uprofil.IJahresabschlussChild.Jahresabschluss
        {
            get{ return Jahresabschluss; }
            set{ Jahresabschluss = value; }
        }

        string norlebex.uprofil.IJahresabschlussChild.JAID
        {
            get{return JAID; }
            set{JAID = value; }
        }

    }
}
