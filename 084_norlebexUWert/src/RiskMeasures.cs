/*
 * Provides interchangeable risk measures over simulated result distributions, each with a
 * simulated value, a closed-form value under a normal distribution and a text description.
 * CreateRisikomass maps the selected type to a class. CreateValueTarget picks the matching
 * collector: a mean item for the standard deviation, otherwise a buffer of all loop values with a
 * level cache so quantile-based measures can be read. VaR and CVaR add the simulated mean as a
 * correction through RisikomassMitKorrektur; DVaR, DCVaR and the standard deviation add none.
 */
using System;
using Evdavik.Aggr;
using Evdavik.DropZone;
using Evdavik.TimeSeries;
using Investigator;
using Evdavik.Sim;
using Evdavik.Filters;
using Evdavik.Destiny;

namespace norlebex.UWert
{
   public abstract class Risikomass : IRisikomass
   {
      public static Risikomass CreateRisikomass( RisikomassTyp selection )
      {
         switch( selection )
         {
            case RisikomassTyp.cvar:
               return new RisikomassCVaR();

            case RisikomassTyp.dvar:
               return new RisikomassDVaR();

            case RisikomassTyp.dcvar:
               return new RisikomassDCVaR();

            case RisikomassTyp.stdabw:
               return new RisikomassStdAbw();

            // Any type without its own case, VaR included, falls back to plain VaR.
            default:
               return new RisikomassVaR();
         }
      }

      public static BaseItem CreateValueTarget( ResultName rn, RisikomassTyp selection, 
         int loops, double niveau, bool ReverseNiveau )
      {
         if( selection == RisikomassTyp.stdabw )
            return new MeanItem( rn, 0 );

         return new FullBufferedFixedItem( rn, 0, loops, ResultType.summary | ResultType.allvalues, new NiveauCache( new[] { niveau }, ReverseNiveau ) );
      }

      public virtual double Korrektur( Result sim )
      {
         return 0;
      }

      public virtual bool MitNiveau()
      {
         return true;
      }

      public abstract double Risikomenge( Evdavik.Sim.Result sim, double niveau );

      public abstract double Normal( double x, double ew, double stdabw );

      public abstract string Description( DescriptionType dt, string argument, string niveau );

      public virtual string DescriptionKorrektur( DescriptionType dt, string argument )
      {
         return null;
      }
   }

   public abstract class RisikomassMitKorrektur : Risikomass
   {
      public override double Korrektur( Result sim )
      {
         if( sim == null )
            return 0;

         return sim.mw;
      }

      public override string DescriptionKorrektur( DescriptionType dt, string argument )
      {
         return string.Format( "E({0})", argument );
      }
   }

   public class RisikomassVaR : RisikomassMitKorrektur
   {
      public override double Risikomenge( Evdavik.Sim.Result sim, double niveau )
      {
         if( sim == null )
            return double.NaN;

         // Negative risk amounts are floored to 0; a missing result gives NaN rather than 0.
         return Math.Max( sim.VaR( niveau ), 0 );
      }

      public override double Normal( double x, double ew, double stdabw )
      {
         // With zero spread the quantile is degenerate and equals the mean, so the value is minus the mean.
         if( stdabw == 0 )
            return -ew;

         return -norm.qnorm( x, ew, stdabw );
      }

      public override string Description( DescriptionType dt, string argument, string niveau )
      {
         if( dt == DescriptionType.regressor )
            return String.Format( Sequences.Index( "Max(VaR", niveau ) + "({0}))", argument );

         return "VaR";
      }
   }

   public class RisikomassDVaR : Risikomass
   {
      public override double Risikomenge( Evdavik.Sim.Result sim, double niveau )
      {
         if( sim == null )
            return double.NaN;

         return Math.Max( sim.DVaR( niveau ), 0 );
      }

      public override double Normal( double x, double ew, double stdabw )
      {
         // The deviation-based measure is the mean minus the quantile, which reduces to zero
         // when there is no spread.
         if( stdabw == 0 )
            return 0;

         // Subtracting the quantile from the mean cancels ew, so the result depends only on stdabw
         // and x.
         return ew - norm.qnorm( x, ew, stdabw );
      }

      public override string Description( DescriptionType dt, string argument, string niveau )
      {
         if( dt == DescriptionType.regressor )
            return String.Format( Sequences.Index( "Max(DVaR", niveau ) + "({0}))", argument );

         return "DVaR";
      }
   }

   public class RisikomassCVaR : RisikomassMitKorrektur
   {
      public override double Risikomenge( Evdavik.Sim.Result sim, double niveau )
      {
         if( sim == null )
            return double.NaN;

         return Math.Max( 0, sim.CVar( niveau ) );
      }

      public override double Normal( double x, double ew, double stdabw )
      {
         if( stdabw == 0 )
            return -ew;

         double p = norm.qnorm( x, 0, 1 );
         // Expected-shortfall form for a normal distribution: the density at the standard
         // quantile, scaled by stdabw / x. For x = 0.05 the density is about 0.103, so the term is
         // about 2.06 * stdabw; stdabw 5 and mean 10 give about 10.3 - 10 = 0.3.
         return -ew + norm.dnorm( p ) * stdabw  / x;
      }

      public override string Description( DescriptionType dt, string argument, string niveau )
      {
         if( dt == DescriptionType.regressor )
            return String.Format( Sequences.Index( "CVaR", niveau ) + "({0})", argument );

         return "CVaR";
      }
   }

   public class RisikomassDCVaR : Risikomass
   {
      public override double Risikomenge( Evdavik.Sim.Result sim, double niveau )
      {
         if( sim == null )
            return double.NaN;

         return Math.Max( 0, sim.DCVaR( niveau ) );
      }

      public override double Normal( double x, double ew, double stdabw )
      {
         if( stdabw == 0 )
            return 0;

         double p = norm.qnorm( x, 0, 1 );
         // The same shortfall term without the mean, so stdabw 5 at x = 0.05 gives about 10.3
         // whatever the mean; zero spread gives 0, as in DVaR.
         return norm.dnorm( p ) * stdabw / x;
      }

      public override string Description( DescriptionType dt, string argument, string niveau )
      {
         if( dt == DescriptionType.regressor )
            return String.Format( Sequences.Index( "Max(DCVaR", niveau ) + "({0}))", argument );

         return "DCVaR";
      }
   }

   public class RisikomassStdAbw : Risikomass
   {
      public override double Risikomenge( Evdavik.Sim.Result sim, double niveau )
      {
         if( sim == null )
            return double.NaN;

         // Returns the spread directly, with no floor at 0; niveau is ignored, in line with
         // MitNiveau returning false.
         return sim.mabw;
      }

      public override double Normal( double x, double ew, double stdabw )
      {
         // ew and x are ignored; the normal value is the spread itself.
         return stdabw;
      }

      public override bool MitNiveau()
      {
         return false;
      }

      public override string Description( DescriptionType dt, string argument, string niveau )
      {
         if( dt == DescriptionType.regressor )
            return String.Format( "<symbol>sigma</symbol>({0})", argument );

         return "StdAbw";
      }
   }
}
