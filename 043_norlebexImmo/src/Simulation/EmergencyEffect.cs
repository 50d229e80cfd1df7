/*
 * Plugs the emergency asset sale into the simulation. It declares the per-year output places,
 * binds each asset's discount index from the destiny, and hands out one EmergencyAction per thread
 * for the bankrupt stage only. MaxYears, taken from the initializer, fixes the length of an
 * action's yearly schedule when that action is first created.
 */
using System.Collections.Generic;
using Evdavik;
using Evdavik.Compiler;
using Evdavik.Properties;
using Evdavik.Sim;


namespace norlebex.Immo.Simulation
{
   public class EmergencyEffect : Effect
   {
      private EmergencyAction.AssetSale[] assets;

      public readonly CreditStock[] credits;

      private int MaxYears;

      public EmergencyEffect(CreditStock[] credits, EmergencyAction.AssetSale[] assets)
      {
         this.credits = credits;
         this.assets = assets;

         this.Rank = 760 ;
         actions = new Dictionary<int, EmergencyAction>();
      }

      public override void Initialize(Initializer ini)
      {
         base.Initialize(ini);
         
         // SystemPlaces declares the yearly data places, including one "_ExpectedLoss" place per
         // credit, which EmergencyAction writes in the final period.
         if (ini.action == IniAction.SystemPlaces)
         {
            ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<double>("EmergencyEstateSale"));
            ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<double>("EmergencyAssetSales"));
            ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<double>("EmergencySales"));
            if (credits != null)
            {
               for (int i = 0; i < credits.Length; i++)
               {
                  ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<double>(credits[i].positionname + "_ExpectedLoss"));
               }
            }

         }
         else if (ini.action == IniAction.StaticPlaces)
         {
            if (assets != null)
            {
               foreach (EmergencyAction.AssetSale a in assets)
               {
                  // Each asset's discount is looked up in the destiny as
                  // "<positionname>_Abschlag"; EmergencyAction reads the random sample at that
                  // index.
                  a.r_abschlag = ini.destiny.Find(a.positionname + "_Abschlag");
               }
            }
         }

         // Set on every Initialize call, whatever the action, and read when an action is first
         // created.
         this.MaxYears = ini.MaxPeriods;
      }

      private Dictionary<int, EmergencyAction> actions;
      public override IAction CreateStagedAction(ActionCreateParam param)
      {
         // Unless both credits and assets are present, no action is created and the effect does
         // nothing.
         if ((param.stage == StageID.bankrupt) 
            && credits != null 
            && assets != null)
         {
            // One action per thread, reused on later calls; its MaxYears is the value at creation
            // time.
            if (!actions.ContainsKey(param.thread))
            {
               actions[param.thread] = new EmergencyAction(credits, assets, MaxYears, param.thread);
            }
            return actions[param.thread];
         }
         return null;
      }

      public override void Claim(EffectedPositions ep)
      {
         base.Claim(ep);
         // Resterloes is claimed for adding, matching the IAdd cast in EmergencyAction.Initialize.
         ep.Add("Resterloes", op.SafeAdd, ushort.MaxValue);
         ep.Add("EmergencyEstateSale", op.Writeable, ushort.MaxValue);
         ep.Add("EmergencyAssetSales", op.Writeable, ushort.MaxValue);
      }

   }
}
