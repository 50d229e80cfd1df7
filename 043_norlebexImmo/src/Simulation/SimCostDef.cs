/*
 * Converts cost definitions into a monthly factor and a payment flag. The scale decides whether a
 * yearly amount is divided down to a month and whether the cost is multiplied by space, cold rent
 * or total rent. The recurrence then multiplies the factor by the months one payment covers.
 * Definitions with an unknown scale or recurrence are marked bIgnore and dropped by
 * SimCostDefinitions, which numbers the kept ones consecutively. Unit costs may carry a
 * forwardable share; building costs never do.
 */
using System.Collections.Generic;
using System.Linq;

namespace norlebex.Immo.Simulation
{
   public class SimCostDef
   {
      /// <summary>
      /// Position in the filtered definitions array, set by SimCostDefinitions.
      /// </summary>
      public int index;
   
      public string cid;

      public PaymentFlag PaymentFlag;

      public double faktor ;

      public bool bIgnore ;

      public readonly double forwardable;
      public readonly int forwardmonths ;
      public readonly double forwardfaktorpermonth ;
      public readonly bool IsForwardable ;

      public readonly Recurrence recurrence;

      public readonly double ClaimedForwardable;
      public readonly string Inflation;
     
      public SimCostDef(CostDef def)
      {
         cid = def.cid;

         this.PaymentFlag = PaymentFlag.None;
         faktor = 1.0;
         bIgnore = false;
         Inflation = def.Inflation;
         ClaimedForwardable = def.ClaimedForwardable;
         recurrence = def.recurrence;
         // Example: a QMYear cost paid yearly gets 1/12 * 12 = 1 and MultiplySpace.
         switch (def.scale)
         {
            case ReferenceScale.UnitYear:
               faktor /= 12.0;
               break;
            case ReferenceScale.QMMonth:
               this.PaymentFlag = PaymentFlag.MultiplySpace;
               break;
            case ReferenceScale.QMYear:
               faktor /= 12.0;
               this.PaymentFlag = PaymentFlag.MultiplySpace;
               break;
            case ReferenceScale.BaseRent:
               this.PaymentFlag = PaymentFlag.MultiplyColdRent;
               break;
            case ReferenceScale.TotalRent:
               this.PaymentFlag = PaymentFlag.MultiplyWarmRent;
               break;
            case ReferenceScale.UnitMonth:
               break;
            default:
               bIgnore = true;
               break;
         }

         switch (def.recurrence)
         {
            case Recurrence.yearly:
               // A yearly payment carries 12 monthly shares, a quarterly payment carries 3.
               // Example: a QMMonth cost paid quarterly gets faktor 3, as in the building
               // constructor for the same case.
               faktor *= 12;
               break;
            case Recurrence.quarterly:
               faktor *= 3;
               break;
            case Recurrence.UniqueAtStart:
            case Recurrence.UniqueAtEnd:
            case Recurrence.Bankrott:
               break;
            case Recurrence.monthly:
               break;
            default:
               bIgnore = true;
               break;
         }

         // forwardmonths is the span one payment covers: 3 for quarterly, 12 for yearly, 1
         // otherwise.
         switch (def.recurrence)
         {
            case Recurrence.quarterly :
               this.forwardmonths = 3;
                  break;
            case Recurrence.yearly:
               this.forwardmonths = 12;
               break;
            default:
               this.forwardmonths = 1 ;
               break;

         }

         forwardable = def.ClaimedForwardable;
         // Example: a quarterly cost with ClaimedForwardable 600 gives 200 per month;
         // forwardmonths is at least 1 here, so the division is defined.
         this.forwardfaktorpermonth = forwardable /forwardmonths;
         this.IsForwardable = forwardable > 0 ;
      }

      /// <summary>
      /// Building costs scale by the unit count where the scale is per unit; they carry no
      /// forwardable share, and forwardmonths and forwardfaktorpermonth stay 0.
      /// </summary>
      public SimCostDef(BuildingCostDef def, int units)
      {
         cid = def.cid;
         this.PaymentFlag = PaymentFlag.None;
         faktor = 1.0;
         bIgnore = false;
         ClaimedForwardable = 0 ;
         Inflation = def.Inflation;

         switch (def.scale)
         {
            case BuildingReferenceScale.UnitYear:
               // The cast makes this a floating-point division: 6 units on a yearly scale give 0.5
               // per month, and a yearly recurrence turns that back into 6.
               faktor = ((double)units) / 12;
               break;
            case BuildingReferenceScale.UnitMonth:
               faktor = units;
               break;
            case BuildingReferenceScale.BuildingYear:
               faktor = 1 / 12.0;
               break;
            case BuildingReferenceScale.QMMonth:
               this.PaymentFlag = PaymentFlag.MultiplySpace;
               break;
            case BuildingReferenceScale.QMYear:
               faktor = 1.0 / 12.0;
               this.PaymentFlag = PaymentFlag.MultiplySpace;
               break;
            case BuildingReferenceScale.BaseRent:
               this.PaymentFlag = PaymentFlag.MultiplyColdRent;
               break;
            case BuildingReferenceScale.TotalRent:
               this.PaymentFlag = PaymentFlag.MultiplyWarmRent;
               break;
            case BuildingReferenceScale.BuildingMonth:
               break;
            default:
               bIgnore = true;
               break;
         }

         switch (def.recurrence)
         {
            case BuildingRecurrence.yearly:
               recurrence = Recurrence.yearly;
               faktor *= 12;
               break;
            case BuildingRecurrence.quarterly:
               recurrence = Recurrence.quarterly;
               faktor *= 3;
               break;
            case BuildingRecurrence.monthly:
               recurrence = Recurrence.monthly;
               break;
            // Any other recurrence drops the cost, and recurrence is then left at its default
            // value.
            default:
               bIgnore = true;
               break;
         }
         IsForwardable = false;
         forwardable = 0.0;
      }

   }

   public class SimCostDefinitions
   {
      public readonly SimCostDef[] definitions;

      public SimCostDefinitions(IEnumerable<CostDef> defs)
      {
         // Ignored definitions are removed before numbering, so indices run from 0 to n-1 over the
         // kept entries: A, an ignored B, and C give A index 0 and C index 1.
         definitions = defs.Select(x => new SimCostDef(x)).Where(x => !x.bIgnore).ToArray();
         for (int i = 0; i < definitions.Length; i++)
         {
            definitions[i].index = i;
         }
      }

      public SimCostDefinitions(IEnumerable<BuildingCostDef> defs, int units)
      {
         definitions = defs.Select(x => new SimCostDef(x, units)).Where(x => !x.bIgnore).ToArray();
         for (int i = 0; i < definitions.Length; i++)
         {
            definitions[i].index = i;
         }
      }

      /// <summary>
      /// A linear scan that returns the first definition with this cid, or null if none matches.
      /// </summary>
      public  SimCostDef ByCID(string key)
      {
         return definitions.Where(x => x.cid == key).FirstOrDefault();
      }
      
   }
}
