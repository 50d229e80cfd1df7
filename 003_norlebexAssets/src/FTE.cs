/*
 * Models a euro asset position whose market value follows the FTE risk factor per plan period.
 * BuildEvents lays out a timeline with a setup event at the start of the first period. Each period
 * then adds a sum reset (from the second period on), the purchases dated in that period, and at
 * the period end a market value adjustment, a value adjustment and an automatic sale. The events
 * write into SnapShot records taken from args.Spots, and later events read values left by earlier
 * ones. This file also holds the market value adjustment used by Pension and the AutoVerkauf event
 * used by both FTE and Pension.
 */
using Evdavik;
using Evdavik.Inventory;
using Evdavik.Properties;
using Evdavik.TimeSeries;
using System;
using System.ComponentModel;

namespace norlebex.Assets;

public class FTE : VermoegensPosition
{
    private double m_Ertragssatz;
    private double m_Startwert;
    private double m_Einstandspreis;

    /// <summary>
    /// The setter raises OnPropertyChanged only when the value actually changes; assigning the same
    /// value raises nothing.
    /// </summary>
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
                this.m_Startwert = Convert.ToDouble(value);
                OnPropertyChanged("Startwert");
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
    /// Both Einstandspreis and Startwert must be strictly positive; zero or negative values make
    /// the position invalid.
    /// </summary>
    public override bool IsValid()
    {
        return (Einstandspreis > 0.0d && Startwert > 0.0d);
    }

    protected override void BuildEvents(Trajectory p, EventContext ec)
    {
        IRisikofaktorYear current = ec.fi["FTE", 0];
        p.Events.Add(new FTESetup() { Time = ec.plan[0].startdate });

        for (int i = 0; i < ec.plan.Length; i++)
        {
            current = ec.fi["FTE", i];
            if (i > 0)
            {
                p.Events.Add(new SummenReset() { Time = ec.plan[i].startdate });
            }
            // A purchase belongs to period i when its date lies between startdate and enddate,
            // both ends included. It is booked at the period start, not at its own date.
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

            p.Events.Add(new MarktwertanpassungFTE(i, current) { Time = ec.plan[i].enddate });
            p.Events.Add(new WertberichtigungAssetEvent(i, EuroKurs.Instance) { Time = ec.plan[i].enddate });
            // Added after the two adjustments for the same end date. StepsBack 3 sets which
            // earlier snapshot AutoVerkauf compares against.
            p.Events.Add(new AutoVerkauf(i, 3, EuroKurs.Instance) { Time = ec.plan[i].enddate });
        }
    }
}

/// <summary>
/// Writes the opening snapshot from the asset's start values, with an exchange rate of 1.
/// </summary>
public class FTESetup : ArticleEvent
{
    public override void Action(EventArguments args)
    {
        FTE asset = (FTE)args.Article;
        SnapShot ss = args.Spots.Next();
        ss["Marktwert"] = asset.Startwert;
        ss["CURPreis"] = asset.Einstandspreis;
        ss["CURKurs"] = 1.0d;
        double preis = ((asset.Startwert == 0) ? asset.Einstandspreis : asset.Startwert);
        // Unrealised gain: Startwert minus Einstandspreis when that is positive and Startwert is
        // non-zero, otherwise 0. Example: Startwert 120 with Einstandspreis 100 gives 20, while
        // Startwert 90 gives 0.
        ss["NRG"] = ((asset.Startwert == 0) ? 0.0d : ((preis > asset.Einstandspreis) ? (preis - asset.Einstandspreis) : 0.0d));
        ss.at = Time;
        ss.EventLabel = Label;
    }

    public override string Description
    {
        get
        {
            return "FX-Setup";
        }
    }

    public override void GetNotifications(ListeningToList list)
    {
    }
}

public class MarktwertanpassungFTE : MarktwertanpassungEvent
{
    private IRisikofaktorYear fteRisiko;
    private int t;

    public MarktwertanpassungFTE(int t, IRisikofaktorYear fteRisiko)
    {
        this.t = t;
        this.fteRisiko = fteRisiko;
    }

    /// <summary>
    /// growth is taken from the risk factor before base.Action, and the market value is read before
    /// and after that call. Ertrag is Ertragssatz times the average of the two values; for example,
    /// rate 0.03 with 100 before and 110 after gives 0.03 * 105 = 3.15.
    /// </summary>
    public override void Action(EventArguments args)
    {
        growth = fteRisiko.GrowthRate();
        double mw_old = args.Spots.Current()["Marktwert"];
        base.Action(args);
        double mw_new = args.Spots.Current()["Marktwert"];
        args.Spots.Current()["Ertrag"] = ((FTE)args.Article).Ertragssatz * (mw_old + mw_new) / 2.0;
    }

    public override string Description
    {
        get
        {
            // Shows growth as a percentage change; for example, growth 1.055 gives Anpassung=5.5%.
            return string.Format("Anpassung={0:0.#%} ", this.growth - 1);
        }
    }

    public override void GetNotifications(ListeningToList list)
    {
        // Registers the risk factor as a notification source for this event.
        list.Add(fteRisiko as INotifyPropertyChanged);
    }
}

/// <summary>
/// Follows the same steps as MarktwertanpassungFTE, but Ertragssatz is read from a Pension article.
/// </summary>
public class MarktwertanpassungPension : MarktwertanpassungEvent
{
    private IRisikofaktorYear fteRisiko;
    private int t;

    public MarktwertanpassungPension(int t, IRisikofaktorYear fteRisiko)
    {
        this.t = t;
        this.fteRisiko = fteRisiko;
    }

    public override void Action(EventArguments args)
    {
        growth = fteRisiko.GrowthRate();
        double mw_old = args.Spots.Current()["Marktwert"];
        base.Action(args);
        double mw_new = args.Spots.Current()["Marktwert"];
        args.Spots.Current()["Ertrag"] = ((Pension)args.Article).Ertragssatz * (mw_old + mw_new) / 2.0;
    }

    public override string Description
    {
        get
        {
            return string.Format("Anpassung={0:0.#%} ", this.growth - 1);
        }
    }

    public override void GetNotifications(ListeningToList list)
    {
        list.Add(fteRisiko as INotifyPropertyChanged);
    }
}

/// <summary>
/// Reduces the position when its market value has fallen relative to an earlier snapshot. It passes
/// null and 0 for the last two base constructor arguments.
/// </summary>
public class AutoVerkauf : BuyAssetEvent
{
    int StepsBack;

    public AutoVerkauf(int t, int StepsBack, IRisikofaktorYear usdkurs) : base(t, usdkurs, null, 0)
    {
        this.t = t;
        this.StepsBack = StepsBack;
        Label = "Automatischer Verkauf";
    }

    public override void Action(EventArguments args)
    {
        // Reads the snapshot at index Count - StepsBack, so at least StepsBack snapshots must
        // exist. mw_new holds that earlier snapshot's value and mw_old the current one.
        double mw_new = args.Spots[args.Spots.Count - StepsBack]["Marktwert"];
        double mw_old = args.Spots.Current()["Marktwert"];
        double value = mw_old - mw_new;

        // No sale happens when the current value is at least the earlier one. Example: earlier 100
        // and current 90 give value -10, which is then added to the new snapshot's Marktwert.
        if (value >= 0) return;    // wird kein Verkauf benötigt, dann brechen wir ab

        SnapShot ss = args.Spots.Next();
        ss["Marktwert"] += value;
        double help = ss["NRG"];
        // The cost price is reset to the market value, so UpdateNRG recomputes the unrealised
        // gain. The drop from the saved help value is then moved into the realised gain RG.
        ss["CURPreis"] = ss["Marktwert"];
        NRGAssetEvent.UpdateNRG(ss, usdkurs.value());
        ss["RG"] += (help - ss["NRG"]);
        ss.at = Time;
        ss.EventLabel = Label;
    }

    public override string Description
    {
        get
        {
            return "automatischer Verkauf";
        }
    }

    public override void GetNotifications(ListeningToList list)
    {
    }
}
