/*
 * Models a pension reserve position whose market value follows the Pensionsreserve risk factor per
 * plan period. BuildEvents schedules a setup event, then per period a sum reset from the second
 * period on and a purchase at the period start. That purchase is the previous year's
 * DotierungSondermittel with its sign flipped. At each period end it adds a market value
 * adjustment, a value adjustment and an automatic sale. Unlike FTE and GoldEUR it takes no
 * user-entered purchases.
 */
using Evdavik;
using Evdavik.Inventory;
using Evdavik.Properties;
using Evdavik.TimeSeries;
using System;
using System.ComponentModel;

namespace norlebex.Assets;

public class Pension : VermoegensPosition
{
    private double m_Startwert;
    private double m_Ertragssatz;
    private double m_Einstandspreis;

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
    /// Requires strictly positive Einstandspreis and Startwert.
    /// </summary>
    public override bool IsValid()
    {
        return (Einstandspreis > 0.0d && Startwert > 0.0d);
    }

    protected override void BuildEvents(Trajectory p, EventContext ec)
    {
        IRisikofaktorYear current = ec.fi["Pensionsreserve", 0];
        p.Events.Add(new PensionSetup() { Time = ec.plan[0].startdate });
        for (int i = 0; i < ec.plan.Length; i++)
        {
            current = ec.fi["Pensionsreserve", i];
            if (i > 0)
            {
                p.Events.Add(new SummenReset() { Time = ec.plan[i].startdate });
            }
            // Booked every period, even when the amount is zero. A Vorjahr value of -50 buys 50,
            // and a positive value gives a negative purchase amount.
            p.Events.Add(
                new BuyAssetEvent(
                    i
                    , EuroKurs.Instance
                    , EuroKurs.Instance
                    , -ec.plan[i].Vorjahr["DotierungSondermittel"]
                ) { Time = ec.plan[i].startdate }
            );
            p.Events.Add(new MarktwertanpassungPension(i, current) { Time = ec.plan[i].enddate });
            p.Events.Add(new WertberichtigungAssetEvent(i, EuroKurs.Instance) { Time = ec.plan[i].enddate });
            // StepsBack 3 makes the sale compare against the snapshot at index Count - 3.
            p.Events.Add(new AutoVerkauf(i, 3, EuroKurs.Instance) { Time = ec.plan[i].enddate });
        }
    }
}

/// <summary>
/// Writes the same opening snapshot as FTESetup: NRG is Startwert minus Einstandspreis when that is
/// positive and Startwert is non-zero, otherwise 0.
/// </summary>
public class PensionSetup : ArticleEvent
{
    public override void Action(EventArguments args)
    {
        Pension asset = (Pension)args.Article;
        SnapShot ss = args.Spots.Next();
        ss["Marktwert"] = asset.Startwert;
        ss["CURPreis"] = asset.Einstandspreis;
        ss["CURKurs"] = 1.0d;
        double preis = ((asset.Startwert == 0) ? asset.Einstandspreis : asset.Startwert);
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
