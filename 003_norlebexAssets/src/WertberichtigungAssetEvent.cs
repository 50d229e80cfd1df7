using Evdavik.TimeSeries;
using Evdavik.Inventory;
using System;
using System.ComponentModel;

namespace norlebex.Assets
{
      /// <summary>
      /// It is obligated to reduce the book value for
      ///    1. immo : UEU down
      ///    2. fremd  : UEST down
      /// UEU has been used to calculate statistical excess on a carryforward
      /// UEST has been used to calculate statistical excess in the past,
      /// To reduce book value, there are two steps, first reduce NRG, if the NRG is zero, then we show stattistic results for book value and statistical excess,
      /// let us see how to perform the updates:
      ///
      /// Angekauft werden €112,5 Mio. zu UEU 0.8; 
      /// stetigen Wertsteigerung; 
      /// 31.12.2015  ⇨ NB= 170 Mio; Marktwerte auf USD 110 Mio; NRG= 0 €; NRGwährungs= €30 Mio; RG= 100; UEU 0.65
      /// 1.Jan  Series UEU: für 2016: 0.82
      /// 2016: Marktwert 110 Mio USD
      /// 31.12  NB≔112,5/0.82 = 137.195; NRGWährung = 137.195 - 112.5 = 24.695; 
      /// </summary>
      public class WertberichtigungAssetEvent : ArticleEvent
      {
            /// <summary>
            /// Writes down price and currency at the end of the period using usdkurs for that year.
            /// </summary>
            private IRisikofaktorYear usdkurs;
            int t;
            public WertberichtigungAssetEvent (
                int year,
                   IRisikofaktorYear usdkurs)
            {
                  Label = "Wertberichtigung";
                  t = year;
                  this.usdkurs = usdkurs;
            }
            public override void Action (EventArguments args)
            {
                  SnapShot ss = args.Spots.Next ();
                  
                  double value = ss["CURPreis"];
                  
                  // ursprünglicher wechselkurs           mit welchem der anschaffungspreis umgerechnet wurde
                  // new wechselkurs                      Wechselkurs am ende des periode
                  double oldUEU  = ss["CURKurs"];
                  // t is stored but this event always uses the rate passed in.
                  double newUEU  = usdkurs.value();

                  // marktwert in der wertbasis
                  double marktCur = ss["Marktwert"] * newUEU;

                  // marktwert unter einstandspreis: preis abschreiben
                  if (marktCur < value)
                  {
                        // Example: Marktwert 100, newUEU 0.8, CURPreis 90 gives marktCur 80, WB
                        // -12.5 and CURPreis 80.
                        ss["WB"] += (marktCur - value) / newUEU;
                        ss["RG"] += (marktCur - value) * (1.0/oldUEU - 1.0/newUEU);
                        ss["CURPreis"] = marktCur;
                        ss.at = Time;
                        ss.EventLabel = "WB Preis";
                        ss = args.Spots.Next ();
                  }

                  // 
                  if (newUEU > oldUEU)
                  {
                        ss ["CURKurs"] = newUEU;
                        ss["WB"] += ss["CURPreis"]*(1.0/newUEU - 1.0/oldUEU);
                  }
                  // update NRG and NRGCUR

                  NRGAssetEvent.UpdateNRG(ss, newUEU);
                  
                  ss.at = Time;
                  ss.EventLabel = "WB Währung";
            }
            public override string Description
            {
                  get
                  {
                        return "aktualisiert WB, RG, NB, Einstandspreis- und Kurs";
                  }
            }
            public override void GetNotifications (ListeningToList list)
            {
                  list.Add (usdkurs as INotifyPropertyChanged);
            }
      }
}
