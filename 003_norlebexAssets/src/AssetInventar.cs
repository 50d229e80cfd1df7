/*
 * Defines the inventory used by the asset stock, and the stock itself. AssetInventar installs the
 * group-sum provider before the base class rebuilds its events, and on stepwise refresh runs only
 * the periods of the first year produced by a PeriodCreator over the inventory template.
 * AssetStock creates one AssetInventar per key and forwards a document to all of them.
 */
using Evdavik.TimeSeries;
using Evdavik.Inventory;
using System;
using Evdavik.Tools;
using Evdavik.Properties;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.Documents;
//using Evdavik.Projektion;

namespace norlebex.Assets
{
        [XmlInclude (typeof(FX))]
        [XmlInclude (typeof(FTE))]
        [XmlInclude (typeof(Gold))]
        [XmlInclude (typeof(Pension))]
        [XmlInclude (typeof(GoldEUR))]
        public class AssetInventar : Inventar
        {
              public bool UseBeta
              {
                get; set;
              }

              protected override void RebuildEvents (
		      EventContext ec)
              {
                  // Set before calling the base, so the sum provider is already in place while the
                  // base rebuilds the events.
                  ec.InventorySum = InventoryTemplate.Template.CreateProvider(true);
                  base.RebuildEvents (ec);
              }
			  
              protected override void RefreshStepwise (EventContext ec)
              {
                  // The inventory acts both as the context's Inventar and as its trajectory.
                  ec.Inventar = this;
                  ec.trajectory = this;
                  // this one needs to be refreshed
                  PeriodCreator pc = new PeriodCreator (ec, false, InventoryTemplate.Template);

                  // Only the periods of Years[0] are run, in the order PeriodCreator lists them.
                  foreach (PeriodInYear p in pc.Years[0])
                  {
                        p.Action ();
                  }
              }
      }
      
      
      /// <summary>
      /// define a stock of multiple inventories,
      /// this needs to be documented (composite with IDocumentMember and IDocument)
      /// </summary>
      public class AssetStock : InventoryStock<AssetInventar>
      {
            protected override AssetInventar CreateInventar (string key)
            {
                  // The stock key becomes the inventory's Name.
                  return new AssetInventar(){
                              Name = key
                        };
            }
            public void SetDocument (IDocument document)
            {
                  foreach (AssetInventar inv in Elements)
                  {
                        inv.SetDocument (document);
                  }
            }
      }
}
