namespace norlebex.FRegeln {
    using Evdavik.Documents;
    using Evdavik.Infrastructure.Attributes;
    using Evdavik.Services;
    using System.Windows.Forms;
    
    
    /// <summary>
    /// The catalogue is registered under "NORLEBEX.Faustregeln", and katalog reads it back by this
    /// same key.
    /// </summary>
    [ConfigFileAttribute("NORLEBEX.Faustregeln", "Faustregeln", typeof(norlebex.FRegeln.Faustregeln))]
    [ExtensionAttribute("FRegeln", "Faustregeln")]
    public class FRExtension : Evdavik.Documents.Extension {
        
        public FRExtension() {
            // The key "NORLEBEX.FR" must match the key the nodes use to read and write the
            // selection in the document.
            this.AddSpecification(new MemberSpecification("NORLEBEX.FR", typeof(norlebex.FRegeln.FRData), "Faustregeln"));
            m_DisplayName = "NORLEBEX Faustregeln";
        }
        
        public override void CheckFinalConfig() {
            base.CheckFinalConfig();
            // If the catalogue is missing, only a message is shown; the form and the analysis
            // still dereference it.
            if ((norlebex.FRegeln.katalog.Faustregeln == null)) {
                MessageBox.Show(_CentralServices.Translator(Evdavik.Central.Instance)["VC.FaustregelnKonfigurationsFileFehlt"]);
            }
        }
    }
}
