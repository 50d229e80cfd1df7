/*
 * Builds the cost-structure options page control from the document's Windpark member and another
 * document value.
 */
using Evdavik.Infrastructure.Attributes;
using Evdavik.BaseData;
using Evdavik.BasicApp;
using norlebex.Risikofaktor;
using norlebex.Wind;

namespace norlebex.Investition {
    [OptionsPage("InvestitionKosten", "Investition-Kostenstruktur")]
    public class KostenPageDefinition : OptionsPageDefinition {
        public KostenPageDefinition()
            : base("InvestitionKosten", "Kostenstruktur") {
        }

        public override System.Windows.Forms.UserControl CreatePage(IFormOptions form, IDocument doc) {
            // The key matches the member registered in WindExtension, and the cast relies on that
            // member's declared Windpark type.
            return new KostenDefPage(form, (Windpark)doc["NORLEBEX.Investition"], doc.Get(RF.RFI));
        }
    }
}
