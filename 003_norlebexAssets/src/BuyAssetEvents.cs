using Evdavik.TimeSeries;
using Evdavik.Inventory;
using System;
using Evdavik.Properties;
using System.Collections.Generic;
using System.Linq;
using System.Collections;
using System.ComponentModel;

namespace norlebex.Assets
{
      /// <summary>
      /// buying a new asset, calculate new NRG, the issue or release ov value by currency,
      /// we need to update the USDKURS before we create a buy event.
      /// 
      /// 
      /// beginning of period
      /// action (zugang, usdkursvorjahr);
      /// action ribs 
      /// example:
      /// 01.01     UR:Mio; 
      /// 1.2.Angekauft werden €112,5 Mio. zu USDKURS 0.8;  (e.g. action zugang=90, usdkurs=0.8, usdkursvorjahr=0.72)
      /// 20.01.    RP=112,5; NB=112,5/0.8=140.625; NRG=0; NRGwähr=0;
      /// 29.06.    UEU = 0.9; ➙- €25 Mio (-USD 22,5 Mio) 
      ///       RP=90*0.9=81; NB=140.625(common:140.625)/0.9(USDKURS!!)=156.25; NRG=0(common:0); NRGwähr=10.625(common:0) => update NRGwähr
      ///                   RG=i.e. (   106.625  (NRG+NRG-NB-NRGwähr)            )
      /// 30.06     UEUST=0.35; 
      /// envent action: =>€90 Mio(USD31,5 Mio) [€60,000 Mio=UR]; there are different strategies:
      /// cash    NRG=NRGwähr=RG= 0; NB=81
      /// immo    
      /// equal   NRG = Buchwert(140.625) - Kaufpreis(81) = 59.535714286
      ///         NRG(in USD) = NRG/UEU=170.18367347 
      ///         NRGwähr     = NB - NRG(USD)         = -29.531250001 
      ///         RG          = RG + Kaufpreis - NB - NRGwähr = 10.625 - 81 + 140.625 + 29.53125 = 99.781250001
      /// 31.12.2015REP;
      /// 1.Jan 31.Dez; MARKET=110; BUCHWERT=170; NRG=0; NRGwähr=30; RG=100;
      /// 
      /// 
      /// 
      /// For real estate it may be appropriate major overvalued assets
      /// immediately.
      /// Put the balance of non aphabetized fixed assets and past special items of investment grants and
      /// brief description why the book value is higher than the fair value on an explanatory descibe why
      /// why the real value must be reduced.
      /// </summary>
      public class BuyAssetEvent : ArticleEvent
      {
            /// <summary>
            /// Market value amount to buy (positive) or sell (negative); subclasses set it just
            /// before the base Action runs.
            /// </summary>
            protected double zugangmarkt;
            protected int t;
            protected IRisikofaktorYear usdkurs;
            protected IRisikofaktorYear usdkursvorjahr;
            public BuyAssetEvent (
                int year, // for investment settings, e.g. beta, kge, etc.
                IRisikofaktorYear usdkurs,
                IRisikofaktorYear usdkursvorjahr,
                double zugang)
            {
                  Label = "Ankauf";
                  t = year;
                  this.usdkurs = usdkurs;
                  this.usdkursvorjahr = usdkursvorjahr;
                  zugangmarkt = zugang;
            }
            public override void Action (EventArguments args)
            {
                // Read from the current snapshot before Next, so it is the value before this
                // transaction.
                double oldMarkt = args.Spots.Current ()["Marktwert"];
                // zugang is correction in transaction:
                // 
                //   transaction > 0    we are buying
                // 
                //   transaction < 0    we are selling, this means
                //                      we are witdrawaling funds
                //                      we can not sell the funds that do not exist
                double zugang = Math.Max (-oldMarkt, zugangmarkt);
                // A zero transaction adds no snapshot, so NRG, NRGCUR and the rate fields keep
                // their earlier values.
                if (zugang == 0.0)
                {
                        // transaction can be 0.0, we need to make sure, there is no change 
                        // to the previous values of:
                        //    NRG, NRGwährung, Kurs, Bewertungseinheit.Datum, Bewertungseinheit.Kurs
                        // there we do not touch those values.
                        return;
                }
                
                SnapShot ss = args.Spots.Next ();
                ss["Marktwert"] = ss["Marktwert"] + zugang;
            
                double nrg = ss["NRG"];
                double nrgcur = ss["NRGCUR"];

                if (zugang > 0.0) // buy in
                {
                        double oldValue = ss["CURPreis"];
                        // The purchase is valued at the previous year's rate: zugang 90 at 0.8
                        // adds 72 to CURPreis.
                        double newValue = zugang * usdkursvorjahr.value();

                        // Umrechnungkurs = [alter Preis + neuer Preis] / [alter Preis / alter Kurs + neuer USD Preis]
                        ss["CURKurs"] = (oldValue + newValue) / (oldValue / ss["CURKurs"] + zugang);

                        // Wertbasis ist im fx (=Bewertungseinheit)
                        // CURPreis ist der Wertbasis (=Bewertungseinheit) für Berechung der Währungswert
                        // ggf kann man die Berechnung auch über usdkursvorjahr machen
                        // → wenn der Preis für nrg noch mehr wert war, dann unterstellt man, dass der Ertrag auch deshalb 
                        //     etwas mehr heut, aber mehr oder weniger ist es auch egal
                        // → sonst nur nomial gerundge 
                        ss["CURPreis"] = ss["CURPreis"] + newValue;
                }
                else
                {
                        // wenn man verkauft, dann berechnet man den Posten CURPreis entsprechend neuerem Marktwert
                        // newPrice = oldPrice x newMarket/oldMarkt
                        //
                        // zum Beispiel:
                        // Marktwert        1000
                        // kurs             0.8
                        // CURPreis         1200
                        // CURKurs          0.7

                        // 1: verkauft zu 500
                        // Marktwert        500 - es wird ein Verlust mitverkauft
                        // kurs             0.8
                        // CURPreis         600
                        // CURKurs          0.7

                        // 2: verkauft zu 1000
                        // Marktwert        1000 - es wird kein Verlust mitverkauft
                        // kurs             0.8
                        // CURPreis         1200
                        // CURKurs          0.7

                        // 3: verkauft zu 1200
                        // Marktwert        1200 - es wird Gewinn realisiert
                        // kurs             0.8
                        // CURPreis         1440
                        // CURKurs          0.7
                        ss["CURPreis"] = ss["CURPreis"] * (ss["Marktwert"]/oldMarkt);
                }

                // update NRG, and NRGCUR after everything is in place,
                // these are calculations from the methode wised defined, you ay replace the calculation by derivation.
                NRGAssetEvent.UpdateNRG (ss, usdkursvorjahr.value());
                
                // there is no change to
                //
                //    ss["IMMOCUR"];
                //    ss["Bewertungseinheit.Datum"]
                //    ss["Bewertungseinheit.Kurs"]
                //
                // RG should be cancelled, in case of sell the value
			      	if (zugang < 0.0)
			            ss ["RG"] = ss ["RG"] + (nrg + nrgcur - ss["NRG"] - ss["NRGCUR"]);
      
                ss.at = Time;
                ss.EventLabel = Label;
            }
            public override string Description
            {
                  get
                  {
                        return String.Format ("Zugang={0:0.##}", zugangmarkt);
                  }
            }
            public override void GetNotifications (ListeningToList list)
            {
                  list.Add (usdkurs as INotifyPropertyChanged);
                  list.Add (usdkursvorjahr as INotifyPropertyChanged);
            }
      }
      //
      //  give here transaction positive value (to buy)
      //  
      public class BuyFXEventMarktwert : BuyAssetEvent
      {
            private Evdavik.Properties.PropertyProvider m_sumGroup;
            private double m_groupzugang;
            /// <summary>
            /// Spreads a group purchase in proportion to market value: zugang 100 to a position
            /// with Marktwert 30 in a group of 120 gives 25.
            /// </summary>
            public BuyFXEventMarktwert (
                int year, // for investment settings, e.g. beta, kge, etc.
                IRisikofaktorYear usdkurs,
                IRisikofaktorYear usdkursvorjahr,
                double zugang,
                Evdavik.Properties.PropertyProvider sumGroup)
                  : base (year, usdkurs, usdkursvorjahr, 0.0)
            {
                  Label = "Zukauf nach marktwert";
                  m_groupzugang = zugang;
                  m_sumGroup = sumGroup;
            }
            public override void Action (EventArguments args)
            {
                  // A group Marktwert sum of zero gives a division by zero.
                  zugangmarkt = m_groupzugang * args.Spots.Current ()["Marktwert"] / m_sumGroup["Marktwert"];
                  base.Action (args);
            }
            public override string Description
            {
                  get
                  {
                        return String.Format ("Zugang={0:0.##}", zugangmarkt);
                  }
            }
            public override IEnumerable<string> NeedsGroupSum ()
            {
                  return new string[]{"Marktwert"};
            }

            public override void GetNotifications (ListeningToList list)
            {
            }
      }
      /// <summary>
      /// Regroups so each position reaches its Beta share of the group market value plus the new
      /// money. The difference to its current market value is bought or sold.
      /// </summary>
      public class BuyFXEventBeta : BuyAssetEvent
      {
            double m_groupzugang;
            double m_sumBeta;
            Evdavik.Properties.PropertyProvider m_sumGroup;
            public BuyFXEventBeta (
                int year, // for investment settings, e.g. beta, kge, etc.
                IRisikofaktorYear usdkurs,
                IRisikofaktorYear usdkursvorjahr,
                double zugang,
                ITrajectoryInventar group,
                Evdavik.Properties.PropertyProvider sumGroup
                )
                  : base (year, usdkurs, usdkursvorjahr, 0.0)
            {
                  Label = "Umschichtung nach Beta";
                  m_groupzugang = zugang;
                  m_sumBeta = 0;
                  // Beta sums come from the year passed in, at construction, so later Beta changes
                  // are not seen until the event is rebuilt.
                  foreach (Trajectory tra in group.TrajectoryInventar)
                  {
                        m_sumBeta += (tra.Article as VermoegensPosition).PerYearDefault (year).Beta;
                  }
                  if (sumGroup == null)
                        throw new ArgumentNullException ();
                  m_sumGroup = sumGroup;
            }
            public override void Action (EventArguments args)
            {
                  // Example: group 200, zugang 100, Beta 0.5 of a total 1.5 gives a target of 100;
                  // a position now at 80 buys 20.
                  double sum = m_sumGroup["Marktwert"] + m_groupzugang;
                  sum *= (args.Article as VermoegensPosition).PerYearDefault (t).Beta / m_sumBeta;
                  zugangmarkt = sum - args.Spots.Current () ["Marktwert"];
                  base.Action (args);
            }
            public override string Description
            {
                  get
                  {
                        return String.Format ("Zugang={0:0.##}", zugangmarkt);
                  }
            }
            public override IEnumerable<string> NeedsGroupSum ()
            {
                  return new string[]{"Marktwert"};
            }
      }
}
