/*
 * Turns an insolvency into yearly cash flows. At the first period of the stage it schedules a
 * discounted sale of each listed asset into a per-year array. Every period it pools that year's
 * asset proceeds with the property sale proceeds, hands the pool to the credit priority splitter
 * and books any surplus. SalePerYear is the state kept across periods, and it is rebuilt from the
 * current period onward each time scheduling runs. Initialize must run before Action, because
 * Action uses the accessors and asset positions bound there and the discount indices that
 * EmergencyEffect sets on each AssetSale.
 */
using System;
using System.Diagnostics;
using System.Linq;
using Evdavik;
using Evdavik.Compiler;
using Evdavik.Destiny;
using Evdavik.Properties;
using Evdavik.Sim;
using teldarel.data;


namespace norlebex.Immo.Simulation
{
   public class EmergencyAction : IAction
   {
      private AssetSale[] assets;

      /// <summary>
      /// One asset to be sold off: positionname names the position whose previous-year value is
      /// sold, RDauer yields the sale delay in months, and r_abschlag indexes the random sample
      /// that holds the discount fraction.
      /// </summary>
      [DebuggerDisplay("AssetSale {positionname} ({r_abschlag})")]
      public class AssetSale
      {
         public readonly string positionname;
         /// <summary>
         /// Bound in Initialize only while still null, so an accessor assigned beforehand is kept.
         /// </summary>
         public IPropertyAccessor<double> position;
         public Int<Dispenser> r_abschlag;
         public readonly IDistribution RDauer;

         public AssetSale(string name, IDistribution dauer)
         {
            this.positionname = name;
            this.RDauer = dauer;
         }
      }

      /// <summary>
      /// Sale proceeds per simulation year, indexed by period; its length is MaxYears, so
      /// param.Period must stay below it.
      /// </summary>
      private double[] SalePerYear;


      public EmergencyAction(CreditStock[] credits, AssetSale[] assets, int MaxYears, int thread)
      {
         this.credits = credits;
         this.assets = assets;
         this.SalePerYear = new double[MaxYears];
         this.Competence = new Competence { thread = thread };
         // The priority splitter is built once over the credits, which Action refreshes at each
         // scheduling pass before any split.
         IKreditFacility[] crs = credits;
         skp = new SimKreditPriorities(crs);
      }

      private readonly SimKreditPriorities skp;
      private IPropertyAccessor<double> assetsale;
      private IAdd Resterloes;
      private IPropertyAccessor<double> estatesale;
      private IPropertyAccessor<double> sales;
      private IPropertyAccessor<double> verkaufserloes;
      private IPropertyAccessor<int> SoldFlag;

      private CreditStock[] credits;

      public void Action(ActionParameter param)
      {
         // Scheduling runs only when the abort's StagePeriod returns 1 for this period; other
         // periods reuse the schedule built then.
         if (param.alt.Abort.StagePeriod(param.Period) == 1)
         {
            // The cast requires simperiod to be a Jahresabschluss; the previous year supplies the
            // asset values to be sold.
            Jahresabschluss jahr = (Jahresabschluss)param.simperiod;
            Jahresabschluss vorjahr = jahr.Vorjahr;
            // Years before the current period keep their entries; only the current and later years
            // are cleared before rescheduling.
            for (int i = param.Period; i < SalePerYear.Length; i++)
            {
               SalePerYear[i] = 0;
            }

            foreach (AssetSale a in assets)
            {
               double sales = vorjahr[a.position];
               // The floored month count is divided by 12 with integer division, which gives whole
               // years of delay. Example: a draw of 30.7 floors to 30, and 30/12 = 2, so at period
               // 3 the sale lands in year 5. Any year past the array is clamped to the last entry.
               int pos = param.Period + (int)Math.Floor(a.RDauer.DrawLocked()) / 12;
               // The value is reduced by the sampled discount: 1000 with a sample of 0.2 adds 800.
               SalePerYear[Math.Min(SalePerYear.Length - 1, pos)] += sales * (1.0 - param.RandomSample[a.r_abschlag]);
            }
            foreach (CreditStock c in credits)
            {
               // Credits are refreshed after the schedule is built and before this period's split.
               c.Update(param.simperiod, param.Period);
            }
         }
         // A SoldFlag of 1 moves to 2 once no asset proceeds remain from this year on; the scan
         // stops at the first nonzero year.
         if (SoldFlag[param.simperiod] == 1)
         {
            bool bb = true;
            for (int i = param.Period; i < SalePerYear.Length && bb; i++)
            {
               bb = bb && SalePerYear[i] == 0;
            }
            if (bb)
            {
               SoldFlag[param.simperiod] = 2;
            }
         }
         foreach (CreditStock c in credits)
         {
            // Each credit's RestMax is written to "<positionname>_Rest" before this year's split.
            param.simperiod[string.Concat(c.positionname, "_Rest")] = c.RestMax;
         }

         assetsale[param.simperiod] = SalePerYear[param.Period];
         // The pool is this year's asset proceeds plus the property sale proceeds already in
         // Verkaufserloes, for example 800 + 5000 = 5800.
         var es = SalePerYear[param.Period] + param.simperiod[verkaufserloes];
         sales[param.simperiod] = es;

         // es is passed by reference, so after Split it holds whatever the splitter left; only a
         // positive remainder goes to Resterloes.
         skp.Split(ref es);

         // The property proceeds are copied into EmergencyEstateSale before Verkaufserloes is
         // zeroed; reversing these two lines would lose them.
         param.simperiod[estatesale] = param.simperiod[verkaufserloes];
         param.simperiod[verkaufserloes] = 0;
         param.simperiod[sales] = SalePerYear[param.Period] + param.simperiod[estatesale];
         if (es > 0)
         {
            Resterloes.Add(param.simperiod, es);
         }

         // In the final period each credit's unpaid amount is written to
         // "<positionname>_ExpectedLoss".
         if (param.Period == SalePerYear.Length - 1)
         {
            foreach (CreditStock c in credits)
            {
               param.simperiod[string.Concat(c.positionname, "_ExpectedLoss")] = c.Unpaied;
            }
         }

      }

      public ICompetence Competence
      {
         get;
      }
      /// <summary>
      /// Binds every place Action reads or writes by name; it must run before Action.
      /// </summary>
      public void Initialize(ActionParameter param)
      {
         assetsale = param.SimTemplate.SafeWriteableAccessorOf<double>("EmergencyAssetSales");

         sales = param.SimTemplate.SafeWriteableAccessorOf<double>("EmergencySales");

         // Resterloes must support IAdd because Action accumulates into it; otherwise Initialize
         // throws.
         Resterloes = param.SimTemplate.SafeWriteableAccessorOf<double>("Resterloes") as IAdd;
         verkaufserloes = param.SimTemplate.SafeWriteableAccessorOf<double>("Verkaufserloes");

         if (Resterloes == null)
         {
            throw new InvalidOperationException("Resterloes cannot Add");
         }
         
         estatesale = param.SimTemplate.SafeWriteableAccessorOf<double>("EmergencyEstateSale");

         SoldFlag = param.SimTemplate.SafeWriteableAccessorOf<int>("SoldFlag");

         // Asset positions are resolved only while null, so a repeated Initialize keeps the first
         // binding.
         foreach (AssetSale a in assets)
         {
            if (a.position == null)
            {
               a.position = param.SimTemplate.SafeAccessorOf<double>(a.positionname);
            }
         }

         foreach (var c in credits)
         {
            c.Initialize(param.SimTemplate);
         }
      }
   }
}
