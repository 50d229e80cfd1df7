using System.Windows.Forms;
using Evdavik;
using Evdavik.Aggr;
// using Evdavik.Aggr.Options;
using Evdavik.BasicApp;
using Evdavik.Documents;
// using Evdavik.Framework.Scheme.Options;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Services;

namespace norlebex.Risiken
{
    /// <summary>
    /// options page definition that creates the SimLoops page and fills it with the requested niveaus and the risk inventory
    /// </summary>
    [OptionsPage("SimLoops", "Simulationsberater Loops")]
    public class SimLoopsDefinition : OptionsPageDefinition
    {
        public SimLoopsDefinition() : base("SimLoops", "Loops.Page")
        {
        }

        public override UserControl CreatePage(IFormOptions form, IDocument doc)
        {
            // The page is built in designer mode too; only its niveau content and risk inventory
            // are skipped there.
            SimLoops page = new SimLoops(form);
            if (!form.DesignMode)
            {
                // Niveaus come from the central instance, while the risk inventory comes from the
                // document being edited.
                page.NiveauContent = _Framework.NiveausRequested(Central.Instance);
                page.Risikoinventar = _RIServicesExtension.Risikoinventar(doc);
            }
            return page;
        }
    }
} //end namespace
