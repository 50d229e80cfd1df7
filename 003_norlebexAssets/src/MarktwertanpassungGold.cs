/*
 * Year-end market value adjustment for gold: the base growth factor is set to the USD growth rate
 * times the gold growth rate, the base adjustment runs, and Ertrag becomes the yield rate times
 * the mean of the market values before and after.
 */
using Evdavik.Inventory;
using Evdavik.TimeSeries;

namespace norlebex.Assets
{
    public class MarktwertanpassungGold : MarktwertanpassungEvent
    {
        IRisikofaktorYear gold;
        IRisikofaktorYear usd;
        private int t;

        public MarktwertanpassungGold( int t, IRisikofaktorYear gold,IRisikofaktorYear usd)
        {
            this.gold=gold;
            this.usd=usd;
            this.t = t;
        }
        public override void Action(EventArguments args)
        {
            growth = usd.GrowthRate() * gold.GrowthRate();
            double et = args.Spots.Current()["Marktwert"];
            base.Action(args);
            et += args.Spots.Current()["Marktwert"];
            // E.g. before 100, after 110, Ertragssatz 0.02 gives 0.02 × 210 / 2 = 2.1.
            args.Spots.Current()["Ertrag"] = ((Gold)args.Article).Ertragssatz*et / 2;
        }
        public override string Description
        {
            // A growth of 1.05 shows as "Anpassung=5%".
            get { return string.Format("Anpassung={0:0.#%} ", growth - 1); }
        }
    }
}
