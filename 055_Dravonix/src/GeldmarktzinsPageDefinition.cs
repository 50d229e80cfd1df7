/*
 * Registers the Geldmarktzins options page under the same id and context as the extension and
 * builds its editor control from the document's NORLEBEX.GMZ data.
 */
using Dravonix;
using Evdavik;
using System.Windows.Forms;
using Evdavik.BaseData;
using Evdavik.BasicApp;
using Evdavik.Properties;
using Evdavik.Infrastructure.Attributes;

namespace Dravonix
{
    [OptionsPage(id: "Geldmarktzins", context: "Geldmarktzins")]
    public class GeldmarktzinsPageDefinition : OptionsPageDefinition
    {

        public GeldmarktzinsPageDefinition ()
            : base("Geldmarktzins", "Geldmarktzins")
        {

        }
        
        public override UserControl CreatePage( IFormOptions form, IDocument doc)
        {
            // The page edits the same GeldmarktzinsData object stored in the document under
            // NORLEBEX.GMZ.
            return new GeldmarktzinsPage(form, (GeldmarktzinsData)doc["NORLEBEX.GMZ"]);
        }
    }
}
