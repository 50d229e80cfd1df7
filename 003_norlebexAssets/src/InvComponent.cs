/*
 * Validates every asset article in the document's inventory and then builds one simulation effect
 * per non-empty inventory. CreateComponent must run before CreateEffects, because CreateEffects
 * only hands over the effects that CreateComponent stored in m_effects. AssetEventContext bundles
 * the plan statements, factor inventory and inventory sum provider that the effects share.
 */
using norlebex.Risikofaktor;
using teldarel.data;
using Evdavik;
using Evdavik.Algebra;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Destiny;
using Evdavik.DropZone;
using Evdavik.Elements;
using Evdavik.Framework;
using Evdavik.Inventory;
using Evdavik.Sim;
//using Evdavik.SimBody;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
//using Tou.ExcelDataBinding;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Elements.Chart;
using Evdavik.Basics;
namespace norlebex.Assets
{
    public class InvComponent : SimComponent
    {
        protected int m_years;
        protected List<Effect> m_effects;

        public InvComponent()
        {
        }

        public override void CreateComponent(SimSetup setup)
        {
            /// Definition des Inventars und des dazugehörigen Kataloges
            m_effects = new List<Effect>();
            // Stored from the setup's maximum period count.
            m_years = setup.MaxPeriods;
            var doc = setup.Context.Get<IDocument>(Ctx.Document);
            var inventar = doc["NORLEBEX.Inventar"] as AssetStock;
            // Labels of all invalid articles are gathered first, so one exception lists every bad
            // position instead of stopping at the first.
            List<string> errors = new List<string>();
            foreach (AssetInventar inv in inventar.Elements)
                foreach (Article o in inv.List)
                    if (!o.IsValid())
                        errors.Add(o.Label);
            if (errors.Count > 0)
                throw new MessageException(string.Format("Ungültige Vermögenspositionen\r\n{0}",
                    string.Join("\r\n", errors.ToArray())));
            // Built only after validation passes, and one context instance is shared by all
            // inventory effects.
            var context = new AssetEventContext(doc);
            foreach (AssetInventar inv in inventar.Elements)
                if (inv.List.Count > 0)
                    m_effects.Add(new InvEffect(inv, context, InventoryTemplate.Template, Katalog.Def));
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            foreach (Effect effect in m_effects)
                ini.AddEffect(effect);
        }

    }


    public class AssetEventContext : EventContext
    {
        /// <summary>
        /// Loads the plan statements and risk factor inventory through the read-only document view,
        /// and creates a summing provider from the inventory template.
        /// </summary>
        public AssetEventContext(IDocument doc)
        {
            plan = (doc as IReadonlyDoc).Get<Jahresabschluesse>(JA.PLANJAHRESABSCHLUESSE);
            fi = (doc as IReadonlyDoc).Get<Faktoreninventar>(RF.RFI);
            InventorySum = InventoryTemplate.Template.CreateProvider(true);
        }
    }
}
