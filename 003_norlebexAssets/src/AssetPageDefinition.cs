/*
 * Registers an options page under the key Assets with the caption Vermögen; each CreatePage call
 * builds a new AssetPage for the options form, without using the document.
 */
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Controls;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Infrastructure;
using Evdavik;
using Evdavik.BasicApp;

namespace norlebex.Assets
{
      [OptionsPage ("Assets", "Vermögen")]
      public class AssetPageDefinition : Evdavik.BasicApp.OptionsPageDefinition
      {
              public AssetPageDefinition () : base("Assets", "Vermögen")
              {
              }
              public override UserControl CreatePage (IFormOptions form, IDocument doc)
              {
                  return new AssetPage (form);
              }
      }


}
