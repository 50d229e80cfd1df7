/*
 * Runs one simulation year of a real estate portfolio. It resets the per-thread simulator in the
 * first period, shortens building lifetimes when the bankrupt stage starts and draws damage risks.
 * It then advances the simulator and walks every active building month by month, summing space,
 * vacancy, rents, possible turnover and running costs. Balance values come from the timelines at
 * the last month of the year and prices come from the simulator. All totals are written to the
 * period through accessors bound in Initialize. Months count from the simulation start, so period
 * p covers months 12p to 12p+11.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Sim;
using Evdavik.Destiny;
using Evdavik.Compiler;
using Evdavik.Properties;
using norlebex.Risikofaktor;
using teldarel.data;

namespace norlebex.Immo.Simulation
{
   public class ImmoAction : IAction
   {
      private readonly Competence m_competence;
      private readonly Simulator sim;
      
      /// <summary>
      /// Reused buffers: bv collects the sum over all timelines, and bv2 receives each single
      /// timeline value.
      /// </summary>
      private readonly Worth bv;
      private readonly Worth bv2;

      private readonly List<String> debuglist;

      private readonly IDType<Stage> i_bankrupt;
      /// <summary>
      /// Fixed at construction from the risk lists present then; when false, the whole risk step is
      /// skipped.
      /// </summary>
      protected readonly bool bAnyRisk;

      public ImmoAction(Competence c, Simulator sim, IDType<Stage> bankrupt)
      {
         this.m_competence = c;
         this.sim = sim;        
         bv = new Worth();
         bv2 = new Worth();
         debuglist = new List<string>();

         i_bankrupt = bankrupt;

         bAnyRisk = sim.Buildings.Any(x => x.Risks.Count > 0);
      }

      protected IPropertyAccessor<double> totalFlaeche;
      protected IPropertyAccessor<double> vermietetFlaeche;
      protected IPropertyAccessor<double> Kaltmiete;
      protected IPropertyAccessor<double> KostenIN;
      protected IPropertyAccessor<double> Pauschalen;
      protected IPropertyAccessor<double> MoeglicherUmsatz;
      protected IPropertyAccessor<double> KostenOut;
      protected IPropertyAccessor<double> Verkehrswert;
      protected IPropertyAccessor<double> Verkaufswert;
      protected IPropertyAccessor<double> Notverkehrswert;
      protected IPropertyAccessor<double> Verkaufserloes;
      protected IPropertyAccessor<double> Verkaufsnebenkosten;
      
      protected IPropertyAccessor<double> BilanzwertVerkauftGrund;
      protected IPropertyAccessor<double> BilanzwertVerkauftGebaeude;
      protected IPropertyAccessor<double> BilanzwertVerkauftENK;

      protected IPropertyAccessor<double> Grundstueckswert;
      protected IPropertyAccessor<double> Gebaeudewert;
      protected IPropertyAccessor<double> afa;
      protected IPropertyAccessor<double> Erwerbsnebenkostenwert;
      protected IPropertyAccessor<double> Beleihungswert;
      protected IPropertyAccessor<double> BRW;

      protected IPropertyAccessor<int> SoldFlag; 

      protected IPropertyAccessor<double> lulBau;
      protected IPropertyAccessor<double> gelAnzahlungen;

      protected IAdd aoaufwendungen;

      public virtual void Action(ActionParameter param)
      {
         // First month of this period's year; for example, period 2 starts at month 24.
         int market = param.Period * 12;
         // Period 0 resets the recorder, contractor names, units, inflation prototypes and
         // buildings, so each run starts the simulator from the same state.
         if (param.Period == 0)
         {
            sim.rec.Clear();
            sim.ContractorNames.Reset();
            foreach (var u in sim.Units)
            {
               u.Reset();
            }
            foreach (var u in sim.inflatableprototypes)
            {
               u.ClearLoop();
            }
            foreach (var b in sim.Buildings)
            {
               b.Reset();
            }
         }
         else if (param.alt.Abort.StagePeriod(param.Period) == 1 && param.Stage == StageID.bankrupt)
         {
            // When the bankrupt stage starts, a building running across the year start ends after
            // a drawn emergency sale delay in months. A building not yet started ends at its start
            // month, so it never becomes active. Buildings that have already ended are left alone.
            foreach (var b in sim.Buildings)
            {
               if ((b.startmonth < market) && (b.endmonth > market))
               {
                  // Example: at market 36 with a draw of 7.6 months, the building ends at month
                  // 44.
                  b.SetEnd(market + (int)Math.Round(b.DauerNotverkauf.DrawLocked()), true);
               }
               else if (b.startmonth >= market)
               {
                  b.SetEnd(b.startmonth, true);
               }
            }
         }
        
         if (bAnyRisk)
         {
            double RiskSum = 0;
            foreach (Building b in sim.Buildings)
            {
               if (b.Risks.Count > 0)
               {
                  // A risk matters only if the building overlaps the year from market to market +
                  // 12.
                  if ((b.startmonth < (market + 12)) && (b.endmonth > market))
                  {// ansonsten spielt Risiko keine Rolle.
                     // A new risk is drawn only when none is active or the active one has run out
                     // by the year start.
                     if ((b.ActiveRisk == null) || ((b.ActiveRisk.start + b.ActiveRisk.duration) <= market))
                     {
                        b.ActiveRisk = b.Risks.DrawRisk(market);
                        if (b.ActiveRisk != null)
                        {
                           // A risk starting outside the building's lifetime is discarded.
                           if ((b.ActiveRisk.start < b.startmonth) || (b.ActiveRisk.start >= b.endmonth))
                           {
                              b.ActiveRisk = null;
                           }
                           else
                           {
                              // Damage is counted only in the year the risk is drawn, not in later
                              // years it still runs.
                              RiskSum += b.ActiveRisk.damage;
                           }
                        }
                     }
                  }
                  else
                  {
                     b.ActiveRisk = null;
                  }
               }
            }

            if (RiskSum != 0)
            {
               // Added rather than overwritten, so other contributions to aoaufwendungen keep
               // their share.
               aoaufwendungen.Add(param.simperiod, RiskSum);
            }
         }
         sim.YearStep(param.Period);


         double totalFlaeche = 0;
         double leerstand = 0;
         double kalt = 0;
         double realnk = 0;
         double pauschalnk = 0;

         double umsatzmoeglichkeit = 0;
         double expense = 0;

         sim.MarketPrices.Update(param.Period);

         // Stays true only if every building ended before this year; with no buildings it stays
         // true as well.
         bool IsBankrupt = true;
         foreach (var b in sim.Buildings)
         {
            IsBankrupt = IsBankrupt && (b.endmonth < market);

            // Example: with market 24, a building running from month 30 to 40 is visited for
            // months 30 to 39. The loop excludes endmonth, so a building ending at month 24 adds
            // nothing.
            if ((b.startmonth <= (market + 11)) && (b.endmonth >= market))
            {
               for (int month = Math.Max(market, b.startmonth); month < Math.Min(b.endmonth, market + 12); month++)
               {
                  double unitfeet = 0;
                  double _kalt = 0;
                  double _pauschalenk = 0;
                  double _realnk = 0;

                  foreach (Compound c in b.compounds)
                  {
                     double compoundsum = 0.0;
                     foreach (Unit u in c.units)
                     {
                        {
                           // The contract covering this month gives the space; when it is in its
                           // empty phase, that space also counts as vacant.
                           Contract con = u.contracts.IntervalAt(month);
                           compoundsum += con.space;

                           if (con.StateAt(month) == cphase.empty)
                           {
                              leerstand += con.space;
                           }

                           ContractMonth cd = u.months[month];
                           _kalt += cd.IncomeCold;
                           _pauschalenk += cd.IncomePauschal;
                           _realnk += cd.IncomeReal;


                           // Unit expenses go straight into the total, independent of the building
                           // cost flags below.
                           expense += cd.expenses.Sum();
                        }
                     }

                     foreach (var m in c.MarcetPrice)
                     {
                        // Possible turnover prices each market price entry on the compound's total
                        // space for this month.
                        umsatzmoeglichkeit += m.Price(compoundsum);
                     }


                     unitfeet += compoundsum;
                  }

                  // totalFlaeche sums space over months, so 1000 square metres active all year
                  // give 12000.
                  totalFlaeche += unitfeet;

                  kalt += _kalt;
                  pauschalnk += _pauschalenk;
                  realnk += _realnk;

                  int buildingmonth = month - b.startmonth;
                  // buildingmonth is the offset from the building's start, and the costs due are
                  // picked by that offset.
                  if ((buildingmonth >= 0 ) && b.Costs.bAny )
                  {
                     double themonthincome = (_kalt + _pauschalenk + _realnk);

                     foreach (SimCost e in b.Costs.CostsInMonth(buildingmonth).Where(x => x.IsValid(buildingmonth)))
                     {
                        // Example: a draw of 2.0 with MultiplySpace over 500 square metres gives
                        // 1000, and a risk CostReduction of 0.25 cuts it to 750. MultiplyColdRent
                        // scales by this month's cold rent, MultiplyWarmRent by cold, flat-rate
                        // and real service income together, and any other flag adds the draw
                        // unchanged.
                        double temp = e.DrawPaymentWithInflation();
                        if (e.PaymentFlag == PaymentFlag.MultiplySpace)
                        {
                           temp *= unitfeet;
                           if (b.InRisk(buildingmonth))
                           {
                              temp *= (1.0 - b.ActiveRisk.CostReduction);
                           }
                        }
                        else if (e.PaymentFlag == PaymentFlag.MultiplyColdRent)
                        {
                           temp *= _kalt;
                        }
                        else if (e.PaymentFlag == PaymentFlag.MultiplyWarmRent)
                        {
                           temp *= themonthincome;
                        }
                        expense += temp;
                     }
                  }
               }
            }
         }
         


         bv.Reset();

         // Balance values are taken at the last month of the year, market + 11.
         int th = market + 11;
         foreach (TimeLine t in sim.timelines)
         {
            t.CurrentValue(th, bv2);
            bv.Add(bv2);
         }

         // The this qualifier is needed because the local totalFlaeche hides the accessor field.
         param.simperiod[this.totalFlaeche] = totalFlaeche;
         // Let space is total space minus vacant space, both summed over the year's months.
         param.simperiod[vermietetFlaeche] = totalFlaeche - leerstand;
         param.simperiod[Kaltmiete] = kalt;
         param.simperiod[KostenIN] = realnk;
         param.simperiod[Pauschalen] = pauschalnk;
         param.simperiod[Verkehrswert] = sim.Price.Verkehrswert;
         param.simperiod[Verkaufswert] = sim.Price.Verkaufswert;
         param.simperiod[Notverkehrswert] = sim.Price.Notverkehrswert;
         param.simperiod[Beleihungswert] = sim.Price.Beleihungswert;
         param.simperiod[BRW] = sim.Price.BRW;
         // Set to 1 once all buildings have ended before this year, otherwise 0.
         SoldFlag[param.simperiod] =  IsBankrupt ? 1 : 0;
         param.simperiod[Verkaufserloes] = sim.Price.Verkaufserloes;
         param.simperiod[MoeglicherUmsatz] = umsatzmoeglichkeit;
         param.simperiod[KostenOut] = expense;
         param.simperiod[Gebaeudewert] = bv.Building;
         param.simperiod[afa] = bv.afaValue;
         param.simperiod[Erwerbsnebenkostenwert] = bv.Charges;
         param.simperiod[Grundstueckswert] = bv.Plot;
         param.simperiod[gelAnzahlungen] = bv.gelAnzahlungen;
         param.simperiod[lulBau] = bv.VLuL;
         param.simperiod[BilanzwertVerkauftGebaeude] = sim.Price.BilanzwertGebaeude;
         param.simperiod[BilanzwertVerkauftGrund] = sim.Price.BilanzwertGrundstueck;
         param.simperiod[BilanzwertVerkauftENK] = sim.Price.BilanzwertENK;
         param.simperiod[Verkaufsnebenkosten] = sim.Price.Verkaufsnebenkosten;
      }

      public ICompetence Competence
      {
         get
         {
            return m_competence;
         }
      }

      /// <summary>
      /// Binds every output place by name; it must run before Action.
      /// </summary>
      public virtual void Initialize(ActionParameter param)
      {
         totalFlaeche = param.SimTemplate.SafeWriteableAccessorOf<double>("gesamtflaeche");
         vermietetFlaeche = param.SimTemplate.SafeWriteableAccessorOf<double>("vermieteteflaeche");
         Kaltmiete = param.SimTemplate.SafeWriteableAccessorOf<double>("Kaltmiete");
         KostenIN = param.SimTemplate.SafeWriteableAccessorOf<double>("RealNK");
         Pauschalen = param.SimTemplate.SafeWriteableAccessorOf<double>("PauschalNK");
         MoeglicherUmsatz = param.SimTemplate.SafeWriteableAccessorOf<double>("MoeglicherUmsatz");
         KostenOut = param.SimTemplate.SafeWriteableAccessorOf<double>("BewirtschaftungskostenOut");
         Verkehrswert = param.SimTemplate.SafeWriteableAccessorOf<double>("Verkehrswert");
         Verkaufswert = param.SimTemplate.SafeWriteableAccessorOf<double>("Verkaufswert");
         Beleihungswert = param.SimTemplate.SafeWriteableAccessorOf<double>("Beleihungswert");
         Gebaeudewert = param.SimTemplate.SafeWriteableAccessorOf<double>("BilanzwertGebaeude");
         Erwerbsnebenkostenwert = param.SimTemplate.SafeWriteableAccessorOf<double>("BilanzwertErwerbsnebenkosten");
         afa = param.SimTemplate.SafeWriteableAccessorOf<double>("afaImmo");
         Grundstueckswert = param.SimTemplate.SafeWriteableAccessorOf<double>("BilanzwertGrundstueck");
         BilanzwertVerkauftGebaeude = param.SimTemplate.SafeWriteableAccessorOf<double>("BilanzwertVerkauftGebaeude");
         BilanzwertVerkauftGrund = param.SimTemplate.SafeWriteableAccessorOf<double>("BilanzwertVerkauftGrundstueck");
         BilanzwertVerkauftENK = param.SimTemplate.SafeWriteableAccessorOf<double>("BilanzwertVerkauftErwerbsnebenkosten");
         Verkaufsnebenkosten = param.SimTemplate.SafeWriteableAccessorOf<double>("Verkaufsnebenkosten");
         Verkaufserloes = param.SimTemplate.SafeWriteableAccessorOf<double>("Verkaufserloes");
         BRW = param.SimTemplate.SafeWriteableAccessorOf<double>("Bodenrichtwert");
         SoldFlag = param.SimTemplate.SafeAccessorOf<int>("SoldFlag");
         Notverkehrswert = param.SimTemplate.SafeWriteableAccessorOf<double>("Notverkehrswert");
         lulBau = param.SimTemplate.SafeWriteableAccessorOf<double>("verbindlichkeitenLuLBau");
         gelAnzahlungen = param.SimTemplate.SafeWriteableAccessorOf<double>("geleisteteAnzahlungenSA");

         // aoaufwendungen must support IAdd because risk damage is added to it; otherwise
         // Initialize throws.
         aoaufwendungen = param.SimTemplate.SafeWriteableAccessorOf<double>("aoaufwendungen") as IAdd;

         if (aoaufwendungen == null)
         {
            throw new InvalidOperationException("aoaufwendungen does not support Add");
         }
      }
   }
}
