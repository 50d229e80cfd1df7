/*
 * Registers an options page under the key "RMCEEP" that edits the document's success-potential
 * data through ErfolgspotentialPage.
 */
using Evdavik;
using Evdavik.BasicApp;
using Evdavik.Elements.Chart;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Services;
using System.Windows.Forms;
using Evdavik.Controls;
using teldarel.data.erfolgspotentiale.definition;
using teldarel.data.erfolgspotentiale;
using teldarel.data;

namespace norlebex.EP
{
    [OptionsPage("RMCEEP", "TELDAREL-Erfolgspotentiale")]
    public class EPPageDefinition : OptionsPageDefinition
    {
        public EPPageDefinition() : base("RMCEEP", "EP.Page")
        {
        }

        public override UserControl CreatePage(Evdavik.Documents.IFormOptions form, Evdavik.Documents.IDocument doc)
        {
            // The form must be a FormOptions or the cast throws; the page receives the document's
            // EP object.
            return new ErfolgspotentialPage((FormOptions)form, doc.Get<Erfolgspotential>(UP.EP));
        }
    }
}
