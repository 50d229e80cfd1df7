/*
 * Report node that shows recommended strategies for the goals stored under "NORLEBEX.FR" in the
 * document. CreateRenderInfo supplies a paragraph holding one RenderFaustregelnEmpfehlung. SetData
 * fills that renderer with the catalogue's Analyse result for the stored ids. Printable reports
 * whether there is anything to show.
 */
namespace norlebex.FRegeln {
    using Evdavik.Documents;
    using Evdavik.Infrastructure.Attributes;
    using Evdavik.Nodes;
    using Evdavik.Render;
    using System.Windows.Forms;
    
    [NodeAttribute("RFRegeln", "Faustregeln Empfehlung")]
    public class ReportFaustregelnEmpfehlungNode : PrintableRenderedNode {
        
        public ReportFaustregelnEmpfehlungNode() {
        }
        
        /// <summary>
        /// Printable only when the document holds FRData with at least one selected id; comment is
        /// left unchanged.
        /// </summary>
        public override bool Printable(ref string comment) {
            FRData d = ((FRData)(m_document["NORLEBEX.FR"]));
            if ((d == null)) {
                return false;
            }
            else {
                if ((d.items == null)) {
                    return false;
                }
                else {
                    if ((d.items.Length == 0)) {
                        return false;
                    }
                    else {
                        return true;
                    }
                }
            }
        }
        
        public override void SetData(Paragraph ri) {
            // Expects at index 0 the renderer that CreateRenderInfo placed in the paragraph.
            RenderFaustregelnEmpfehlung r = ((RenderFaustregelnEmpfehlung)(ri[0]));
            Strategie[] s = katalog.Faustregeln.Analyse(((FRData)(m_document["NORLEBEX.FR"])).items);
            r.SetData(ref s);
        }
        
        public override Paragraph CreateRenderInfo(bool printing) {
            return new Paragraph(new norlebex.FRegeln.RenderFaustregelnEmpfehlung(), this);
        }
    }
}
