/*
 * Hosts the goal-selection form and moves the selection between the form and the document entry
 * "NORLEBEX.FR". ToForm loads the stored ids into the checkboxes, and FromForm writes the checked
 * ids back. The Auswerten button jumps to the node named by Results, and the Buchtipp button opens
 * the document named by Buchtipp. Both values come in through NodeSwitch properties, and a null or
 * empty value makes its button do nothing.
 */
namespace norlebex.FRegeln {
    using norlebex.FRegeln.forms;
    using Evdavik.BaseCtrl;
    using Evdavik.Infrastructure.Attributes;
    using Evdavik.Nodes;
    using System.Windows.Forms;
    
    /// <summary>
    ///This node shows the goal selection form
    ///</summary>
    [NodeAttribute("FRegeln", "Faustregeln")]
    public class ReportFaustregelnNode : PrintableNode {
        private FaustregelnZiele form;
        
        private string m_results;
        
        private string m_bookfile;
        
        public ReportFaustregelnNode() {
            // The form is built once per node and its button handlers are attached here, so they
            // stay wired for the node's lifetime.
            this.form = new FaustregelnZiele();
            this.form.Auswerten.Click += this.Auswerten_Click;
            this.form.Buchtipp.Click += this.Buchtipp_Click;
        }
        
        public override Control control() {
            return form;
        }
        
        public override void ToForm() {
            form.data = ((FRData)(m_document["NORLEBEX.FR"]));
        }
        
        /// <summary>
        /// Replaces only the items array of the FRData already in the document; form.data builds a
        /// fresh FRData from the checkboxes.
        /// </summary>
        public override void FromForm() {
            ((FRData)(m_document["NORLEBEX.FR"])).items = form.data.items;
        }
        
        /// <summary>
        ///The node which is shown when the evaluation button is clicked
        ///</summary>
        [NodeSwitchAttribute("Auswertungsseite")]
        public string Results {
            get {
                return m_results;
            }
            set {
                m_results = value;
            }
        }
        
        /// <summary>
        /// Path of the document that the Buchtipp button opens.
        /// </summary>
        [NodeSwitchAttribute("Buchtipp")]
        public string Buchtipp {
            get {
                return m_bookfile;
            }
            set {
                m_bookfile = value;
            }
        }
        
        private void Auswerten_Click(object sender, System.EventArgs e) {
            if ((string.IsNullOrEmpty(this.Results) == false)) {
                this.GotoNode(this.Results);
            }
        }
        
        private void Buchtipp_Click(object sender, System.EventArgs e) {
            if ((string.IsNullOrEmpty(this.Buchtipp) == false)) {
                DocumentLinkItemHandler.OpenDocument(this.Buchtipp);
            }
        }
    }
}
