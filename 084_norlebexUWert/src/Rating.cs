/*
 * Pairs a number with a display label and maps values to and from a 1-to-5 scale by a power law
 * whose factor and exponent are read from the risk options on each call; NaN passes through
 * unchanged.
 */
using System;
using System.Linq;

namespace norlebex.UWert
{
   public class RatingItem
   {
      public double item;
      public string label;

      public RatingItem( double item )
      {
         this.item = item;
         // Runs after item is set, so the label is the percent text, e.g. 12.5% for 0.125.
         label = ToString(); 
      }

      public RatingItem( string Label, double item )
      {
         label = Label;
         this.item = item;
      }

      public override string ToString()
      {
         return item.ToString( "0.#%" );
      }
   }

   public static class RatingPod
   {
      public static float P_To_R15( float value )
      {
         if( float.IsNaN( value ) )
            return value;

         var rf = Evdavik.Aggr.SimOptions.RisikoOptions();
         // Inverse of R15_To_P, then clamped to 1..5: rfaktor 0.02, rpotenz 2 and value 0.08 give
         // (0.08 / 0.02)^(1/2) = 2, while R15_To_P applies no clamp.
         var wsel = Math.Pow( value / rf.rfaktor, 1.0 / rf.rpotenz );
         return (float)Math.Min( 5, Math.Max( 1, wsel ) );
      }

      public static float R15_To_P( float value )
      {
         if( float.IsNaN( value ) )
            return value;

         var rf = Evdavik.Aggr.SimOptions.RisikoOptions();
         var o = rf.rfaktor * Math.Pow( value, rf.rpotenz );
         return (float)o;
      }
   }
}
