/*
 * Registers an options page keyed "IKRating" whose control is an IKRatingEditor built from the
 * form and the settings returned by FNExtension.IKRating().
 */
using norlebex.FinanzNav.IKRating;
using Evdavik.BasicApp;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using System.Windows.Forms;

namespace norlebex.FinanzNav
{
    [OptionsPage("IKRating", "IK-Rating-Einstellungen")]
    public class IKRatingPageDefinition : OptionsPageDefinition
    {
        public IKRatingPageDefinition()
            : base("IKRating", "VC.Bilanzrating")
        {
        }

        public override UserControl CreatePage(IFormOptions form, IDocument doc)
        {
            return new IKRatingEditor(form, FNExtension.IKRating());
        }
    }
}
