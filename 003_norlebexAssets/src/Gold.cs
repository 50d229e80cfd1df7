/*
 * Holds the opening figures of a gold position (start value, yield rate, cost price and cost
 * rate), raising a change notice when one of them changes, and schedules the position's events
 * over the plan years. BuildEvents places one GoldSetup at the first year's start, then for each
 * year adds a SummenReset from the second year on, a purchase event for each purchase dated in
 * that year, and a market value adjustment and a write-down at year end. The USD factor of each
 * year becomes the prior-year factor of the next.
 */
using Evdavik.Basics;
using Evdavik.Inventory;
using Evdavik.Properties;
using Evdavik.TimeSeries;

namespace norlebex.Assets
{
    public class Gold : VermoegensPosition
    
    {
	    private double m_Startwert;
	    private double m_Ertragssatz;
	    private double m_Einstandspreis;
	    private double m_Einstandskurs;

	    public double Startwert
	    {
		    get
		    {
			    return m_Startwert;
		    }

		    set
		    {
			    // A notice is raised only when the new value differs exactly from the stored one,
			    // so setting the same value again is silent.
			    if (value != m_Startwert)
			    {
				    m_Startwert = value;
				    OnPropertyChanged("Startwert");
			    }
		    }
	    }

	   

	    public double Ertragssatz
	    {
		    get
		    {
			    return m_Ertragssatz;
		    }

		    set
		    {
			    if (value != m_Ertragssatz)
			    {
				    m_Ertragssatz = value;
				    OnPropertyChanged("Ertragssatz");
			    }
		    }
	    }

	    public double Einstandspreis
	    {
		    get
		    {
			    return m_Einstandspreis;
		    }

		    set
		    {
			    if (value != m_Einstandspreis)
			    {
				    m_Einstandspreis = value;
				    OnPropertyChanged("Einstandspreis");
			    }
		    }
	    }

	    public double Einstandskurs
	    {
		    get
		    {
			    return m_Einstandskurs;
		    }

		    set
		    {
			    if (value != m_Einstandskurs)
			    {
				    m_Einstandskurs = value;
				    OnPropertyChanged("Einstandskurs");
			    }
		    }
	    }


	    /// <summary>
	    /// All three opening figures must be strictly positive; Ertragssatz is not checked, so zero
	    /// or negative yield passes.
	    /// </summary>
	    public override bool IsValid()
	    {
		    return Einstandskurs > 0 && Einstandspreis > 0 &&
		        Startwert > 0;
	    }

	    #region ArticleActions
	    protected override void BuildEvents(Evdavik.Inventory.Trajectory p, EventContext ec)
	    {
		    // Index -1 is the USD factor of the year before the first plan year, used by the setup
		    // and by the first year's purchases.
		    IRisikofaktorYear riskvorjahr = ec.fi["USD", -1];
		    p.Events.Add(new GoldSetup(riskvorjahr) { Time = ec.plan[0].startdate });
		    for (int jahr = 0; jahr < ec.plan.Length; jahr++)
		    {
			    IRisikofaktorYear risk = ec.fi["USD", jahr];
			    IRisikofaktorYear risk_31deczfj = ec.fi["Gold12M", jahr];
			   
			    if (jahr > 0)
			    {
				    p.Events.Add(new SummenReset() { Time = ec.plan[jahr].startdate });
			    }
			    // Bounds are inclusive on both dates, and the purchase event is timed at the
			    // year's start, not at its own Datum.
			    for (int i = 0; i < kaeufe.Count; i++)
			    {
				    if (kaeufe[i].Datum >= ec.plan[jahr].startdate && kaeufe[i].Datum <= ec.plan[jahr].enddate)
				    {
					    p.Events.Add(new BuyAssetEvent(jahr, risk, riskvorjahr, kaeufe[i].Marktwert) { Time = ec.plan[jahr].startdate });
				    }
			    }
			    // Both year-end events share the year's end date and are added in this order.
			    p.Events.Add(new MarktwertanpassungGold(jahr, risk_31deczfj, risk) { Time = ec.plan[jahr].enddate });
			    p.Events.Add(new WertberichtigungAssetEvent(jahr, risk)
			    {
				    Time = ec.plan[jahr].enddate
			    });
			    // Carried forward so the next year's purchases get this year's USD factor as their
			    // prior-year rate.
			    riskvorjahr = risk;
		    }
	    }
	    #endregion
    }
}
