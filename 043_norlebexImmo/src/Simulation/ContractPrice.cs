/*
 * Turns rent phases into rent amounts for each contract in one simulation run. SimPrice holds the
 * fixed inputs for a phase. ContractPriceList builds one ContractPrice per phase and picks the
 * class by two things: whether a Pauschal distribution is present, and the RentScale. Draw must
 * run first: it draws each phase's base rent, multiplied by space in the per-space classes.
 * Inflate then multiplies that by the current market index and stores the results in Kaltmiete and
 * Pauschalkosten. CreatePayment later weights those amounts by the month's RiskRentFactor and adds
 * them to the ContractMonth income fields.
 */
using norlebex.Immo.Vermietung;
using Evdavik.Destiny;
using System;
using System.Linq;
namespace norlebex.Immo.Simulation
{
    /// <summary>
    /// Inputs for one rent phase, shared by every ContractPriceList created from it. A null
    /// Pauschalkosten selects the per-unit or per-space classes instead of the Pauschal ones.
    /// </summary>
    public class SimPrice
    {
        public readonly int Duration;
        public readonly IDistribution Kaltmiete;
        public readonly IDistribution Pauschalkosten;
        public readonly RentAdaption Adaption;
        /// <param name="Pauschalkosten">wenn null dann bezahlen wir zusätzlich zur Kaltmiete die Sonstigen Kosten</param>
        public SimPrice(int Duration, IDistribution Kaltmiete, IDistribution Pauschalkosten, RentAdaption Adaption)
        {
            this.Duration = Duration;
            this.Kaltmiete = Kaltmiete;
            this.Pauschalkosten = Pauschalkosten;
            this.Adaption = Adaption;
        }

    }

    /// <summary>
    /// Base of the per-contract price. Draw fills DrawnKaltmiete and Inflate rescales it into
    /// Kaltmiete, so Inflate must follow each Draw before CreatePayment reads the amount.
    /// </summary>
    public abstract class ContractPrice 
    {

        public readonly int Duration;

        /// <summary>
        /// Numeric value of the phase's RentAdaption enum. ContractPriceList treats any value above
        /// 0 as an adaption.
        /// </summary>
        public readonly int Adaption;
        /// <summary>
        /// read only protection - works also in loop
        /// </summary>
        protected readonly SimPrice price;

        /// <summary>
        /// Kaltmiete nach scalierung, ohne Index, (..) und der Zeit
        /// </summary>
        protected double DrawnKaltmiete;

        /// <summary>
        /// Kaltmiete - ist zum erstellen der payments da - ohne: Indices, IRR(Wohnwert), Verteiltung der Einnahmen auf Kosten-Kategorien (Kosten die keine Mietbasis sind), (Kostenkategorie mit Mietbasis, Leerstand, Ausplanung)
        /// </summary>
        public double Kaltmiete { get; protected set; }

        /// <summary>
        /// Set from the constructor flag in the per-unit and per-space classes, and forced to false
        /// in the Pauschal classes.
        /// </summary>
        public bool RealKosten
        {
            get; protected set;
        }
        public ContractPrice(SimPrice price)
        {
            this.Duration = price.Duration;
            this.Adaption = (int)price.Adaption;
            this.price = price;
        }
        public abstract void Draw(double space);

        public override string ToString()
        {
            return string.Format("Kalt: {0}, Duration: {1}", Kaltmiete, Duration);
        }

        /// <summary>
        /// Scales from DrawnKaltmiete, not from the previous Kaltmiete, so repeated calls do not
        /// compound: drawn 1000 with index 1.02 gives 1020, and a later call with 1.05 gives 1050.
        /// </summary>
        public virtual void Inflate(double inflation)
        {
            Kaltmiete = inflation * DrawnKaltmiete;
        }
        /// <summary>
        /// Adds the cold rent, weighted by the month's risk factor, to IncomeCold. The Recycler is
        /// not used here.
        /// </summary>
        public virtual void CreatePayment(ContractMonth month, Recycler rec)
        {
            month.IncomeCold += Kaltmiete*month.RiskRentFactor();
        }
    }

    /// <summary>
    /// The rent is a per-unit amount, so the space argument of Draw is ignored.
    /// </summary>
    public class ContractPricePerUnit : ContractPrice
    {
        public ContractPricePerUnit(SimPrice price, bool bRealKosten) : base(price)
        {
            this.RealKosten = bRealKosten;
        }
        /// <summary>
        /// Kaltmiete is set here too, so it holds the drawn amount even before Inflate runs.
        /// </summary>
        public override void Draw(double space)
        {
            DrawnKaltmiete = price.Kaltmiete.DrawLocked();
            Kaltmiete = DrawnKaltmiete;
        }
    }
    public class ContractPricePerSpace : ContractPrice
    {
        public ContractPricePerSpace(SimPrice price, bool bRealKosten) : base(price)
        {
            this.RealKosten = bRealKosten;
        }
        /// <summary>
        /// Multiplies the drawn rate by space: 12.5 per unit of space over 80 gives 1000.
        /// </summary>
        public override void Draw(double space)
        {
            DrawnKaltmiete = space * price.Kaltmiete.DrawLocked();
            Kaltmiete = DrawnKaltmiete;
        }
    }

    /// <summary>
    /// Adds a flat Pauschal charge next to the cold rent. The constructor throws for a SimPrice
    /// without Pauschalkosten and always sets RealKosten to false.
    /// </summary>
    public abstract class ContractPricePauschal : ContractPrice
    {
        public double Pauschalkosten;
        public double DrawnPauschalkosten;
        public ContractPricePauschal(SimPrice price) : base(price)
        {
            if (price.Pauschalkosten == null)
                throw new ArgumentNullException("Pauschalkosten");
            this.RealKosten = false;
        }

        /// <summary>
        /// Both amounts are rescaled from their drawn values with the same index.
        /// </summary>
        public override void Inflate(double inflation)
        {
            Kaltmiete = inflation * DrawnKaltmiete;
            Pauschalkosten = inflation * DrawnPauschalkosten;
        }
        /// <summary>
        /// The same risk factor r weights both the cold rent and the flat charge, so the two
        /// incomes move together.
        /// </summary>
        public override void CreatePayment(ContractMonth month, Recycler rec)
        {
            var r = month.RiskRentFactor();
            month.IncomeCold += Kaltmiete*r;
            month.IncomePauschal += Pauschalkosten*r;
        }
    }

    public class ContractPricePauschalPerUnit : ContractPricePauschal
    {
        public ContractPricePauschalPerUnit(SimPrice price) : base(price)
        {
        }

        /// <summary>
        /// Only the drawn values are set here. Kaltmiete and Pauschalkosten keep their previous
        /// values until Inflate runs, which ContractPriceList.Draw does right afterwards.
        /// </summary>
        public override void Draw(double space)
        {
            DrawnKaltmiete = price.Kaltmiete.DrawLocked();
            DrawnPauschalkosten = price.Pauschalkosten.DrawLocked();
        }
    }

    public class ContractPricePauschalPerSpace : ContractPricePauschal
    {
        public ContractPricePauschalPerSpace(SimPrice price) : base(price)
        {
        }

        /// <summary>
        /// Both the rent rate and the flat-charge rate are multiplied by space before Inflate
        /// scales them.
        /// </summary>
        public override void Draw(double space)
        {
            DrawnKaltmiete = space * price.Kaltmiete.DrawLocked();
            DrawnPauschalkosten = space * price.Pauschalkosten.DrawLocked();
        }
    }
    /// <summary>
    /// we should separate the prices from the inflation
    /// </summary>
    public class ContractPriceList
    {
        public readonly ContractPrice[] prices;
        public readonly ContractInflationList inflations;
        public readonly bool HasAdaption;
        private double InitialMarketprice;
        private double InitialRent;
        /// <summary>
        /// Builds one ContractPrice per SimPrice in order, so prices[i] belongs to sp[i]. A null or
        /// empty list is rejected before any object is made.
        /// </summary>
        public ContractPriceList(SimPrice[] sp,PrototypeRentInflationList inflation,PrototypeRentInflationList marketindex,double Threshold,double InflationAbsolute,int InflationStartMonth,bool bRealKosten, RentScale scale)
        {
            if (sp == null)
                throw new ArgumentNullException("Mietpreisliste fehlt");
            if (sp.Length == 0)
                throw new InvalidOperationException("Mietpreisliste Leer");

            prices = new ContractPrice[sp.Length];
            for (int i = 0; i < prices.Length; i++)
            {
                if (sp[i].Pauschalkosten == null)
                {
                    if (scale==RentScale.WohnRaum) prices[i] = new ContractPricePerSpace(sp[i], bRealKosten);
                    else if (scale == RentScale.Unit) prices[i] = new ContractPricePerUnit(sp[i], bRealKosten);
                }
                else
                {
                    if (scale == RentScale.WohnRaum) prices[i] = new ContractPricePauschalPerSpace(sp[i]);
                    else if (scale == RentScale.Unit) prices[i] = new ContractPricePauschalPerUnit(sp[i]);
                }
            }

            // True when at least one phase has a positive Adaption value.
            HasAdaption = prices.Any(x => x.Adaption > 0);

            this.inflations = new ContractInflationList(inflation, marketindex,Threshold,InflationAbsolute,InflationStartMonth);
            // NaN marks that Draw has not run yet, so InitialPriceOnCurrentMarket returns NaN
            // until then.
            this.InitialMarketprice = double.NaN;
            this.InitialRent = double.NaN;
        }
        /// <summary>
        /// Draws every phase and inflates them all with the current market index. It then records
        /// that index and the first positive Kaltmiete as the starting point.
        /// </summary>
        public void Draw(double space)
        {
            for (int i = 0; i < prices.Length; i++)
                prices[i].Draw(space);

            {
                var inf = this.inflations.CurrentMarketIndex;
                InitialMarketprice = inf;
                for (int i = 0; i < prices.Length; i++)
                    prices[i].Inflate(inf);

                //Ersterzeitpunkt
                InitialRent = 0;
                // InitialRent takes the first phase with a positive rent. With phases of 0 and 800
                // it is 800; if no rent is positive it stays 0.
                for (int i = 0; i < prices.Length;  i++)
                {
                    if (prices[i].Kaltmiete > 0)
                    {
                        InitialRent = prices[i].Kaltmiete;
                        break;
                    }
                }
            }

        }

        /// <summary>
        /// Rescales the initial rent by the market's movement since Draw: 800 drawn at index 1.00
        /// becomes 840 at index 1.05.
        /// </summary>
        public double InitialPriceOnCurrentMarket()
        {
            return InitialRent * inflations.CurrentMarketIndex / InitialMarketprice;
        }

        /// <summary>
        /// Passes the check on to the inflation list, which compares its series against the given
        /// year.
        /// </summary>
        public void Validate(int year)
        {
            inflations.Validate(year);
        }

    }
}
