/*
 * Fills the first snapshot of a gold position from its opening figures and the prior-year USD
 * factor, deriving the unrealised gain NRG and the currency figure NRGCUR.
 */
using System;
using Evdavik.TimeSeries;
using Evdavik.Inventory;

namespace norlebex.Assets
{
    public class GoldSetup : ArticleEvent
    {
        private IRisikofaktorYear usdkursvorjahr;

        public GoldSetup(IRisikofaktorYear usdkurs)
        {
            this.usdkursvorjahr = usdkurs;
        }
        public override void Action(EventArguments args)
        {
            Gold gold = (Gold)args.Article;
            SnapShot ssGold = args.Spots.Next();
            ssGold["Marktwert"] = gold.Startwert;
            ssGold["CURPreis"] = gold.Einstandspreis;
            ssGold["CURkurs"] = gold.Einstandskurs;
            // With no start value the cost price stands in; otherwise start value times USD rate,
            // e.g. 100 × 1.1 = 110.
            double mw = gold.Startwert == 0 ? gold.Einstandspreis : gold.Startwert * usdkursvorjahr.value();
            // Continuing the example, cost price 90 gives NRG 110 − 90 = 20; a zero start value or
            // a market value at or below cost gives 0.
            ssGold["NRG"] = gold.Startwert == 0 ? 0 : mw > gold.Einstandspreis ? mw - gold.Einstandspreis : 0;
            // Only when the rate exceeds Einstandskurs, e.g. price 90, rate 1.1, Einstandskurs 0.8
            // gives 90 / 0.3 = 300; otherwise 0.
            ssGold["NRGCUR"] = usdkursvorjahr.value() > gold.Einstandskurs ? gold.Einstandspreis / (usdkursvorjahr.value() - gold.Einstandskurs) : 0;
            ssGold.at = Time;
            ssGold.EventLabel = Label;
        }
        public override string Description
        {
            get
            {
                return "Gold-Setup";
            }
        }

        /// <summary>
        /// Registers the prior-year USD factor so changes to it are listened to.
        /// </summary>
        public override void GetNotifications(ListeningToList list)
        {
            list.Add(usdkursvorjahr as System.ComponentModel.INotifyPropertyChanged);
        }
    }
}
