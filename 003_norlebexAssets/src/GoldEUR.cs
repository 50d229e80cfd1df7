/*
 * Models a gold position held in euros whose market value follows the Gold12M risk factor per plan
 * period. BuildEvents adds a setup event at the first period start. Each period then adds a sum
 * reset from the second period on, the purchases dated inside the period, and at the period end a
 * market value adjustment followed by a value adjustment. Unlike FTE and Pension it schedules no
 * automatic sale, and its setup event writes no NRG.
 */
using Evdavik;
using Evdavik.Inventory;
using Evdavik.Properties;
using Evdavik.TimeSeries;
using System;

namespace norlebex.Assets;

public class GoldEUR : VermoegensPosition
{
    private double m_Startwert;
    private double m_Ertragssatz;
    private double m_Einstandspreis;

    /// <summary>
    /// Change notification fires only when the value actually changes.
    /// </summary>
    public double Startwert
    {
        get
        {
            return this.m_Startwert;
        }
        set
        {
            if (value != this.m_Startwert)
            {
                this.m_Startwert = value;
                OnPropertyChanged("Startwert");
            }
        }
    }

    public double Ertragssatz
    {
        get
        {
            return this.m_Ertragssatz;
        }
        set
        {
            if (value != this.m_Ertragssatz)
            {
                this.m_Ertragssatz = value;
                OnPropertyChanged("Ertragssatz");
            }
        }
    }

    public double Einstandspreis
    {
        get
        {
            return this.m_Einstandspreis;
        }
        set
        {
            if (value != this.m_Einstandspreis)
            {
                this.m_Einstandspreis = value;
                OnPropertyChanged("Einstandspreis");
            }
        }
    }

    /// <summary>
    /// Valid only when both Einstandspreis and Startwert are strictly positive.
    /// </summary>
    public override bool IsValid()
    {
        return (this.Einstandspreis > 0.0d && this.Startwert > 0.0d);
    }

    protected override void BuildEvents(Trajectory p, EventContext ec)
    {
        p.Events.Add(new GoldSetupEUR() { Time = ec.plan[0].startdate });
        for (int i = 0; i < ec.plan.Length; i++)
        {
            // The risk factor is looked up by period index, so each period's adjustment uses that
            // period's own factor.
            IRisikofaktorYear goldkurs = ec.fi["Gold12M", i];
            if (i > 0)
            {
                p.Events.Add(new SummenReset() { Time = ec.plan[i].startdate });
            }
            // Purchases dated inside the period, ends included, are booked at the period start
            // with EuroKurs for both rate arguments.
            for (int j = 0; j < kaeufe.Count; j++)
            {
                if (kaeufe[j].Datum >= ec.plan[i].startdate && kaeufe[j].Datum <= ec.plan[i].enddate)
                {
                    p.Events.Add(
                        new BuyAssetEvent(
                            i
                            , EuroKurs.Instance         // defaultUSD2EUR
                            , EuroKurs.Instance         // usd2eur
                            , kaeufe[j].Marktwert  // vom Benutzer eingegebener Kaufwert
                        ) { Time = ec.plan[i].startdate }
                    );
                }
            }
            p.Events.Add(new MarktwertanpassungGoldEUR(i, goldkurs) { Time = ec.plan[i].enddate });
            p.Events.Add(new WertberichtigungAssetEvent(i, EuroKurs.Instance) { Time = ec.plan[i].enddate });
        }
    }
}

public class GoldSetupEUR : ArticleEvent
{
    /// <summary>
    /// Opening snapshot: market value from Startwert and cost price from Einstandspreis.
    /// </summary>
    public override void Action(EventArguments args)
    {
        GoldEUR asset = (GoldEUR)args.Article;

        SnapShot ss = args.Spots.Next();
        ss["Marktwert"] = asset.Startwert;
        ss["CURPreis"] = asset.Einstandspreis;
        ss["CURkurs"] = 1.0d;
        ss.at = Time;
        ss.EventLabel = Label;
    }

    public override string Description
    {
        get
        {
            return "GoldEUR-Setup";
        }
    }

    public override void GetNotifications(ListeningToList list)
    {
    }
}

public class MarktwertanpassungGoldEUR : MarktwertanpassungEvent
{
    private IRisikofaktorYear gold;
    private int t;

    public MarktwertanpassungGoldEUR(int t, IRisikofaktorYear gold)
    {
        this.gold = gold;
        this.t = t;
    }

    public override void Action(EventArguments args)
    {
        // growth is taken from the gold factor before base.Action. Ertrag is Ertragssatz times the
        // mean of the value before and after; for example, 0.01 with 200 and 220 gives 2.1.
        growth = gold.GrowthRate();
        double mw_old = args.Spots.Current()["Marktwert"];
        base.Action(args);
        double mw_new = args.Spots.Current()["Marktwert"];
        args.Spots.Current()["Ertrag"] = ((GoldEUR)args.Article).Ertragssatz * (mw_old + mw_new) / 2.0;
    }

    public override string Description
    {
        get
        {
            // Shows growth as a percentage change; for example, growth 0.95 shows as
            // Anpassung=-5%.
            return string.Format("Anpassung={0:0.#%} ", this.growth - 1);
        }
    }
}
