/*
 * Defines article events that each rewrite named values in the spot series. Depreciation lowers
 * AHK by a share of UHK, a market-value adjustment scales Marktwert, a reset zeroes the period
 * sums, and the book-value, NRG and WB events derive values with Min/Max from AHK, Marktwert,
 * Buchwert and Abschreibung. Apart from SafeGroupShare, each Action takes args.Spots.Next(),
 * writes its keys, then stamps that snapshot with the event's Time and Label, so each event leaves
 * one labelled row. Several events read values that others write, such as Buchwert and
 * Abschreibung, so the order in which they run decides the results.
 */
using Evdavik.Properties;
using Evdavik.Inventory;
using System;
using Evdavik.TimeSeries;
using System.Collections.Generic;


namespace norlebex.Assets
{
      public class AbschreibungEvent : ArticleEvent
      {
            /// <summary>
            /// Fraction of UHK charged on each run; the constructor default 0.01 means 1%.
            /// </summary>
            public double percent;

            public AbschreibungEvent()
            {
                  Label = "Abschreibung";
                  percent = 0.01;
            }
            public override void Action(EventArguments args)
            {
                  SnapShot ss = args.Spots.Next();
                  // Abschreibung is overwritten, not added up, and AHK drops by it. Example: UHK
                  // 1000, percent 0.01, AHK 500 gives Abschreibung 10 and AHK 490.
                  ss["Abschreibung"] = ss["UHK"]*percent;
                  ss["AHK"] = ss["AHK"] - ss["Abschreibung"];
                  ss.at = Time;
                  ss.EventLabel = Label;
            }
            public override string Description
            {
                  get
                  {
                        // The % format multiplies by 100, so 0.01 is shown as "Satz=1% von UHK".
                        return String.Format("Satz={0:0.#%} von UHK", percent);
                  }
            }
            public override void GetNotifications(ListeningToList list)
            {
            }
      }
      public class MarktwertanpassungEvent : ArticleEvent
      {
            /// <summary>
            /// Multiplicative factor on Marktwert, e.g. 1.05 for +5%; the NaN default leaves
            /// Marktwert untouched.
            /// </summary>
            public double growth;

            public MarktwertanpassungEvent()
            {
                  Label = "Marktwertanpassung";
                  growth = Double.NaN;
            }
            public override void Action(EventArguments args)
            {
                  SnapShot ss = args.Spots.Next();
                  // With growth still NaN the event still emits a stamped snapshot, only Marktwert
                  // stays as it was.
                  if (!Double.IsNaN(growth))
                        ss["Marktwert"] = ss["Marktwert"]*growth;
                  ss.at = Time;
                  ss.EventLabel = Label;
            }
            public override string Description
            {
                  get
                  {
                        // Shows the factor as a change, so growth 1.05 is formatted as
                        // "Anpassung=5%".
                        return String.Format("Anpassung={0:0.#%} ", growth - 1);
                  }
            }
            public override void GetNotifications(ListeningToList list)
            {
            }
      }
      public class SummenReset : ArticleEvent
      {
        public SummenReset()
        {
            Label = "Reset Summen";
        }
        public override void Action(EventArguments args)
        {
            SnapShot ss = args.Spots.Next();
            // Zeroes the accumulators Abschreibung, RG, WB and Ertrag so the next period's events
            // start from 0.
            ss["Abschreibung"] = 0;
            ss["RG"] = 0;
            ss["WB"] = 0;
            ss["Ertrag"] = 0;
            
            ss.at = Time;
            ss.EventLabel = Label;
        }
        public override string Description
        {
            get
            {
                return "Summen auf 0 setzen";
            }
        }
        public override void GetNotifications(ListeningToList list)
        {
        }
      }
      public class Buchwert1Event : ArticleEvent
      {
            public double growth;

            public Buchwert1Event()
            {
                  Label = "Buchwertanpassung1";
            }
            public override void Action(EventArguments args)
            {
                  SnapShot ss = args.Spots.Next();
                  // Buchwert can only fall here: it becomes the smallest of AHK, Marktwert and the
                  // previous Buchwert. Example: AHK 490, Marktwert 470, Buchwert 480 gives 470.
                  double emin = Math.Min(ss["AHK"], ss["Marktwert"]);
                  ss["Buchwert"] = Math.Min (emin, ss["Buchwert"]);
                  ss.at = Time;
                  ss.EventLabel = Label;
            }
            public override string Description
            {
                  get
                  {
                        return "Min(AHK, Marktwert, Buchwert)";
                  }
            }
            public override void GetNotifications(ListeningToList list)
            {
            }
      }
      
      public class Buchwert2Event : ArticleEvent
      {
            public double growth;

            public Buchwert2Event()
            {
                  Label = "Buchwertanpassung2";
            }
            public override void Action(EventArguments args)
            {
                  SnapShot ss = args.Spots.Next();
                  // Unlike Buchwertanpassung1, the previous Buchwert is ignored, so the book value
                  // can rise again up to Min(AHK, Marktwert). Example: AHK 490, Marktwert 520,
                  // Buchwert 470 gives 490.
                  ss["Buchwert"] = Math.Min(ss["AHK"], ss["Marktwert"]);
                  ss.at = Time;
                  ss.EventLabel = Label;
            }
            public override string Description
            {
                  get
                  {
                        return "Min(AHK, Marktwert)";
                  }
            }
            public override void GetNotifications(ListeningToList list)
            {
            }
      }
      public class NRG1Event : ArticleEvent
      {
            public double growth;

            public NRG1Event()
            {
                  Label = "NRG";
            }
            public override void Action(EventArguments args)
            {
                  SnapShot ss = args.Spots.Next();
                  // NRG is the excess of Marktwert over Buchwert, never negative. Marktwert 520
                  // and Buchwert 490 give 30; Marktwert 450 gives 0.
                  ss["NRG"] = Math.Max(0.0, ss["Marktwert"] - ss["Buchwert"] );
                  ss.at = Time;
                  ss.EventLabel = Label;
            }
            public override string Description
            {
                  get
                  {
                        return "NRG=Max(0, Markwert-Buchwert)";
                  }
            }
            public override void GetNotifications(ListeningToList list)
            {
            }
      }
      public class Wertberichtigung1Event : ArticleEvent
      {
            public double growth;

            public Wertberichtigung1Event()
            {
                  Label = "WB1";
            }
            public override void Action(EventArguments args)
            {
                  SnapShot ss = args.Spots.Next();
                  // WB is kept at or below 0. Example: Marktwert 450, Buchwert 490, Abschreibung
                  // 10 gives Min(0, -30) = -30; a positive difference yields 0.
                  ss["WB"] = Math.Min(0.0, ss["Marktwert"] - ss["Buchwert"] + ss["Abschreibung"] );              
                  ss.at = Time;
                  ss.EventLabel = Label;
            }
            public override string Description
            {
                  get
                  {
                  return "WB=Min(0, Marktwert-Buchwert-Abschreibung)";
                  }
            }
            public override void GetNotifications(ListeningToList list)
            {
            }
      }
      public class Irgendwas2Event : ArticleEvent
      {
            public double growth;

            public Irgendwas2Event()
            {
                  Label = "Irgendwas2";
            }
            public override void Action(EventArguments args)
            {
                  SnapShot ss = args.Spots.Next();
                  // Unlike WB1 this result can be positive, capped by Max(0, AHK-Buchwert).
                  // Example: Marktwert 520, Buchwert 470, Abschreibung 10, AHK 490 gives Min(60,
                  // 20) = 20.
                  ss["WB"] = Math.Min(ss["Marktwert"] - ss["Buchwert"] + ss["Abschreibung"], Math.Max(0, ss["AHK"] - ss["Buchwert"]) );
                  ss.at = Time;
                  ss.EventLabel = Label;
            }
            public override string Description
            {
                  get
                  {
                        return "WB=Min(Marktwert-Buchwert-Abschreibung), Max(0, AHK-Buchwert))";
                  }
            }
            public override void GetNotifications(ListeningToList list)
            {
            }
      }
      
      public class SafeGroupShare : ArticleEvent
      {
        protected double share;
        public SafeGroupShare(List<Article> positions)
        {
            Label = "Umschichtung";
        }
        public override void Action(EventArguments args)
        {
            double sum = 0;

            share = args.Spots.Current()["Marktwert"]/sum;
            // Advances the spot series without writing any value or stamping Time and Label,
            // unlike the other events here.
            args.Spots.Next();
        }
        public override string Description
        {
            get { return "SafeGroupShare"; }
        }
        public override void GetNotifications(ListeningToList list)
        {
        }
      }
}
