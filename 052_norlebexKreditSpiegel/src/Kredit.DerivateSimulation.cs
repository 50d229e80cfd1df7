/*
 * Turns interest-rate collars on a credit into per-year simulation payments. ZinsDerivatEUR
 * collects, once per collar, the credit periods whose start lies inside the collar term and groups
 * them by balance-sheet year. For each regular stage it copies these periods into the stage
 * thread's form and hands them to a ZinsDerivatAction, or in the purchase year to
 * ZinsDerivatActionMitKosten, which also deducts the price. The action pays the rate excess over
 * the upper bound and charges the shortfall below the lower bound, on the smaller of nominal and
 * remaining debt. ZinsParam maps dates to year indexes and reads expected rates, Zinsstruktur
 * interpolates a ten-year rate curve, and WaehrungsAbsicherungComponent adds currency-hedge
 * effects.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using Evdavik.DropZone;
using norlebex.Risikofaktor;
using norlebex.Divers;
using Evdavik.Sim;
using teldarel.data;
using Evdavik.TimeSeries;
using Evdavik.Aggr;
using Evdavik.Algebra.Collections;

namespace norlebex.KreditSpiegel
{
    /// <summary>
    /// Common IAction implementation to incorporate ZinsCollars into simulation
    /// </summary>
    public class ZinsDerivatAction : DerivatAction
    {
        #region protected Felder

        /// <summary>
        /// Converters for the collar's currency and the credit's currency, built from the thread's
        /// factor inventory so that amounts are converted at each simulated year's rates.
        /// </summary>
        protected IKurs m_InstrumentWaehrung;
        protected IKurs m_KreditWaehrung;
        /// <summary>
        /// Indexed first by year, then by period within that year; it has the same shape as
        /// ZinsDerivatEUR.m_kreditzahlungen, from which it is built.
        /// </summary>
        protected KreditIntervalThread[][] m_kreditzahlungen;
        protected double m_nominal;
        protected double m_obergrenze;

        protected double m_untergrenze;

        #endregion protected Felder

        public ZinsDerivatAction(int thread, int alternative, KreditIntervalThread[][] kreditzahlungen, ZinsCollar z, IFaktoreninventar rf, string kreditwaehrung, string instrumentwaehrung) :
            base(new Competence(-1, alternative, thread), "Derivatenwirkung")
        {
            m_nominal = z.Nominalhoehe;
            m_obergrenze = z.Obergrenze;
            m_untergrenze = z.Untergrenze;
            m_kreditzahlungen = kreditzahlungen;
            m_KreditWaehrung = NonEuro.CreateKurs(kreditwaehrung, rf);
            m_InstrumentWaehrung = NonEuro.CreateKurs(instrumentwaehrung, rf);
        }

        /// <summary>
        /// Sums over the year's periods. The volume is the period length in years times the smaller
        /// of nominal and remaining debt, both converted to EUR for that year. A rate above the
        /// upper bound adds the excess times volume, and a rate below the lower bound subtracts the
        /// shortfall. Example: rate 0.05, upper bound 0.04, length 0.25, nominal 1,000,000 and debt
        /// 800,000 give volume 200,000 and a payment of 0.01 × 200,000 = 2,000. A rate between the
        /// bounds adds nothing, and a year without periods returns 0.
        /// </summary>
        public override double Zahlung(int year)
        {
            double wert = 0.0;

            if (m_kreditzahlungen[year].Length >= 0)
            {
                double zins = 0.0;
                double volumen = 0.0;

                foreach (KreditIntervalThread perioden in m_kreditzahlungen[year])
                {
                    // Each period's rate is tested against the bounds with that period's own
                    // volume.
                    zins = perioden.zins[year];

                    volumen = perioden.lengthInYears * Math.Min(m_InstrumentWaehrung.ConvertToEUR(m_nominal, year), m_KreditWaehrung.ConvertToEUR(perioden.restschuldNative, year));

                    if (zins > m_obergrenze)
                        wert += (zins - m_obergrenze) * volumen;
                    if (zins < m_untergrenze)
                        wert -= (m_untergrenze - zins) * volumen;
                }
            }

            return wert;
        }
    }

    /// <summary>
    /// Common IAction implementation to incorporate ZinsCollars into simulation
    /// </summary>
    public class ZinsDerivatActionMitKosten : ZinsDerivatAction
    {
        #region protected Felder

        protected double m_kosten;

        #endregion protected Felder

        public ZinsDerivatActionMitKosten(int thread, int alternative, KreditIntervalThread[][] kreditzahlungen, ZinsCollar z, double kosten, IFaktoreninventar rf, string kreditwaehrung, string instrumentwaehrung) :
            base(thread, alternative, kreditzahlungen, z, rf, kreditwaehrung, instrumentwaehrung)
        {
            this.m_kosten = kosten;
        }

        /// <summary>
        /// The price is held in the instrument currency, converted to EUR at the given year and
        /// deducted once from that year's payoff; only the action created for the purchase year is
        /// of this type.
        /// </summary>
        public override double Zahlung(int year)
        {
            return base.Zahlung(year) - (m_InstrumentWaehrung.ConvertToEUR(m_kosten, year));
        }
    }

    public class ZinsDerivatEUR : Derivat
    {
        #region protected Felder

        /// <summary>
        /// Balance-sheet year index of the purchase date, from ZinsParam.DateToYear;
        /// CreateStagedAction charges the price only in the period equal to this index.
        /// </summary>
        protected int m_kostenyear;
        /// <summary>
        /// One KreditYear per simulated year holding the credit periods that fall into that year
        /// and into the collar term; built once in the constructor and converted per thread on each
        /// action creation.
        /// </summary>
        protected KreditYear[] m_kreditzahlungen;
        protected ZinsCollar z;
        protected string m_waehrung;

        #endregion protected Felder

        /// <summary>
        /// Lists the name, then the text of every stored period in year order, then purchase year,
        /// price, nominal and both bounds, joined with CRLF line breaks.
        /// </summary>
        public override string Description
        {
            get
            {
                var lines = new List<string>() { "Name=" + Name, "Intervals" };
                lines.AddRange(this.m_kreditzahlungen.SelectMany(x=> x.periods,(y, w)=> w.ToString()));
                lines.Add(String.Format("KostenYear=\t{0}", m_kostenyear));
                lines.Add(String.Format("Kosten=\t{0}", z.Preis));
                lines.Add(String.Format("Nominal=\t{0:#,##0.##}", z.Nominalhoehe));
                lines.Add(String.Format("Obergrenze=\t{0}", z.Obergrenze));
                lines.Add(String.Format("Untergrenze=\t{0}", z.Untergrenze));
                return String.Join("\r\n",lines.ToArray());
            }
        }

        protected override string Wirkungsposition { get => "Derivatenwirkung"; }

        /// <summary>
        /// Walks k phase by phase. Each absolute interval of a phase becomes a KreditInterval
        /// carrying its start, year index, remaining debt, length, the phase rate and the credit's
        /// start year.
        /// </summary>
        public ZinsDerivatEUR(Kreditphasen k, ZinsCollar z, ZinsParam zp, IThreadedFaktoreninventar rf, int MaxYears)
            : base(rf)
        {
            m_kreditzahlungen = new KreditYear[MaxYears];
            m_waehrung = k.kredit.waehrung;
            this.Name = z.Bezeichnung;
            this.z = z;

            m_kostenyear = zp.DateToYear(z.Kaufdatum);

            var kreditPeriods = new List<KreditInterval>[MaxYears];
            for (int i = 0; i < MaxYears; i++)
                kreditPeriods[i] = new List<KreditInterval>();

            foreach (var phase in new PhaseEnumerator(k, zp))
            {
                foreach (var periode in phase.Phase.AbsoluteIntervals(phase))
                {
                    // Zinswerte im Derivat nur aus Perioden innerhalb der Zinsversicherung
                    if (z.Laufzeit.Contains(periode.anfang))
                    {
                        KreditInterval kz = new KreditInterval(periode.anfang, zp.DateToYear(periode.anfang), k.Restschuld(periode.anfang,zp), periode.LengthInYears, phase.Phase.Zinssatz, zp.DateToYear(k.anfang));
                        // A period is kept only with positive remaining debt, positive length, and
                        // a year index from 0 up to below both MaxYears and the number of
                        // balance-sheet dates; a start before the first balance-sheet year maps to
                        // -1 in DateToYear and is dropped here.
                        if (kz.restschuldNative > 0 & kz.lengthInYears > 0 & kz.year >= 0 & kz.year < Math.Min(MaxYears, zp.Bilanzstichtage.Length))
                            kreditPeriods[kz.year].Add(kz);
                    }
                }
            }

            // Zusammenstellung der Kreditzahlungen je Jahr -- m_kreditzahlungen[year][perioden]
            for (int i = 0; i < MaxYears; i++)
                m_kreditzahlungen[i] = new KreditYear(kreditPeriods[i]);
        }

        /// <summary>
        /// Only the regular stage yields an action, and other stages get null. Each call converts
        /// the intervals for the stage's thread, and the period equal to the purchase year gets the
        /// variant that also deducts the price.
        /// </summary>
        public override IAction CreateStagedAction(ActionCreateParam param)
        {
            if (param.stage == StageID.regular)
            {
                if (param.period == this.m_kostenyear)
                    return new ZinsDerivatActionMitKosten(param.thread, param.alternative, this.CreateThreadedIntervals(this.m_faktoren[param.thread]), z, z.Preis, this.m_faktoren[param.thread], this.m_waehrung, z.Waehrung);
                else
                    return new ZinsDerivatAction(param.thread, param.alternative, this.CreateThreadedIntervals(this.m_faktoren[param.thread]), z, this.m_faktoren[param.thread], this.m_waehrung, z.Waehrung);
            }
            return null;
        }

        /// <summary>
        /// Builds a jagged array with the same year and period layout as m_kreditzahlungen, turning
        /// each stored interval into its per-thread form bound to fi.
        /// </summary>
        protected KreditIntervalThread[][] CreateThreadedIntervals(IFaktoreninventar fi)
        {
            KreditIntervalThread[][] intervals = new KreditIntervalThread[m_kreditzahlungen.Length][];
            KreditIntervalThread[] KreditIntevalYear;

            for (int i = 0; i < m_kreditzahlungen.Length; i++)
            {
                KreditIntevalYear = new KreditIntervalThread[m_kreditzahlungen[i].Length];

                intervals[i] = KreditIntevalYear;

                for (int j = 0; j < m_kreditzahlungen[i].Length; j++)
                {
                    KreditIntevalYear[j] = this.m_kreditzahlungen[i][j].CreateThreadedInterval(fi);
                }
            }
            return intervals;
        }

    }
    /// <summary>
    /// Some helpfull parameter for interval calculations
    /// </summary>
    public class ZinsParam
    {
        #region protected Felder

        /// <summary>
        /// Start dates of consecutive balance-sheet years; index i is year i in every year-based
        /// lookup of this class.
        /// </summary>
        public readonly System.DateTime[] Bilanzstichtage;
        protected Faktoreninventar fi;
        /// <summary>
        /// Filled on first access to Bilanzintervalle and reused afterwards.
        /// </summary>
        protected norlebex.Divers.Interval[] m_Bilanzintervalle;

        #endregion protected Felder

        #region public methods

        /// <summary>
        /// Covers the larger of the plan count and the configured factor years, starting at the
        /// first plan's start date and stepping one year at a time, so the later plans' dates are
        /// not read.
        /// </summary>
        public ZinsParam(Faktoreninventar fi, Jahresabschluesse Planungen)
        {
            int yearsUsed = Math.Max(Planungen.Length, RFSetup.Configuration.RFJahre);
            DateTime start = EndDatumToAnfangsDatum(Planungen[0].Stichtag);

            Bilanzstichtage = new DateTime[yearsUsed];
            for (int i = 0; i < yearsUsed; i++)
            {
                Bilanzstichtage[i] = start;
                start = start.AddYears(1);
            }
            this.fi = fi;
        }

        /// <summary>
        /// Takes start dates from the plans while they last and continues in one-year steps after
        /// them; with no plans, the first date is one year after the current time.
        /// </summary>
        public ZinsParam(Faktoreninventar fi, Jahresabschluesse Planungen, int years)
        {
            Bilanzstichtage = new DateTime[years];
            DateTime next = System.DateTime.Now;

            for (int i = 0; i < years; i++)
            {
                if (i < Planungen.Length)
                    next = EndDatumToAnfangsDatum(Planungen[i].Stichtag);
                else
                    next = next.AddYears(1);

                Bilanzstichtage[i] = next;
            }
            this.fi = fi;
        }

        public double ConvertFromTo(double amount, DateTime at, string currencyFrom, string currencyTo)
        {
            // DateToYear gives -1 before the first year and 100 after the covered ones; these are
            // clamped to the first or last year before converting.
            return ConvertFromTo(amount, Math.Max(0, Math.Min(this.DateToYear(at), this.Bilanzstichtage.Length - 1)), currencyFrom, currencyTo);
        }

        public double ConvertFromTo(double amount, int year, string currencyFrom, string currencyTo)
        {
            return fi.ConvertFromTo(amount, year, currencyFrom, currencyTo);
        }

        public double ConvertToEUR(double amount, DateTime at, string currency)
        {
            return ConvertToEUR(amount, Math.Max(0, Math.Min(this.DateToYear(at), this.Bilanzstichtage.Length - 1)), currency);
        }

        public double ConvertToEUR(double amount, int year, string currency)
        {
            return fi.ConvertToEUR(amount, year, currency);
        }

        /// <summary>
        /// Returns the index of the interval containing at. It returns -1 when there are no
        /// intervals or at lies before the first start, and 100 for a date after the covered years.
        /// </summary>
        public int DateToYear(DateTime at)
        {
            Interval[] intLZ = this.Bilanzintervalle;
            if (intLZ.Length == 0)
                return -1;

            for (int i = 0; i < intLZ.Length; i++)
            {
                if (intLZ[i].Contains(at))
                    return i;
            }

            if (DateTime.Compare(at, intLZ[0].anfang) < 0)
                return -1;

            return 100;
        }

        /// <summary>
        /// Turns a closing date into the day after the same date one year earlier; a closing on the
        /// last day of December becomes the first of January of that same year.
        /// </summary>
        public static DateTime EndDatumToAnfangsDatum(System.DateTime d) => new System.DateTime(d.Year - 1, d.Month, d.Day).AddDays(1);

        /// <summary>
        /// Splits months into whole years and remaining months, borrowing a year when the month
        /// would drop to zero or below, and caps the day at 28 so that every resulting month is
        /// valid. Example: going back 14 months from March gives January one year earlier, and
        /// going back 5 months from March gives October of the year before.
        /// </summary>
        public static DateTime SubMonth(DateTime at, int months)
        {
            int yearsToSubtract = (int)Math.Round((double)(months / 12));
            months = months % 12;
            if (at.Month > months)
                return new DateTime(at.Year - yearsToSubtract, at.Month - months, Math.Min(28, at.Day));
            else
                return new DateTime(at.Year - yearsToSubtract - 1, at.Month - months + 12, Math.Min(28, at.Day));
        }

        /// <summary>
        /// Returns interest at year of specified date (rounded down)
        /// </summary>
        public double ZinsEWAt(ZinsDefinition zins, DateTime at, DateTime StartReference)
        {
            // Fixed rates ignore the date. Otherwise the expected variable factor is read at
            // StartReference when FixFromStart is set, else at at, then scaled by Factor and
            // raised by marge, e.g. 0.02 × 1.0 + 0.015 = 0.035.
            if (zins.IsFixZins())
                return zins.Festzins;

            double lastVariableRate = ZinsEWAt(zins.Varzins, (zins.FixFromStart) ? StartReference : at);
            double effectiveRate = ((lastVariableRate * zins.Factor) + zins.marge);

            return effectiveRate;
        }

        public double ZinsEWAt(string zinsitem, DateTime at)
        {
            // Returns NaN for a date before the first balance-sheet date unless the configuration
            // assumes constant factors there, and NaN for an unknown factor name.
            if ((DateTime.Compare(at, Bilanzstichtage[0]) < 0) & !RFSetup.Configuration.AssumeConstantFaktorBeforeYear0)
                return double.NaN;

            // zinsfaktor
            var faktor = fi[zinsitem];
            if (faktor == null)
                return double.NaN;

            // determine correct rf-year for given date
            int year = Bilanzstichtage.Length - 1;

            // Dates before year 0 read year 0, and dates from the last start onward keep the last
            // index. All other dates take the year i with start[i] ≤ at < start[i + 1].
            if (DateTime.Compare(at, Bilanzstichtage[0]) < 0)
                year = 0;
            else if (year > 0)
            {
                for (int i = 0; i < Bilanzstichtage.Length - 1; i++) // d in Zinseszeitraum
                {
                    if ((DateTime.Compare(at, Bilanzstichtage[i]) >= 0) & (DateTime.Compare(at, Bilanzstichtage[i + 1]) < 0))
                    {
                        year = i;
                        break;
                    }
                }
            }

            return faktor.Erwartungswert(year);
        }

        /// <summary>
        /// Built on first access and then cached: interval i runs from start i to start i + 1, and
        /// the last interval runs one year past the last start.
        /// </summary>
        public Interval[] Bilanzintervalle
        {
            get
            {
                if (m_Bilanzintervalle == null)
                {
                    m_Bilanzintervalle = new Interval[Bilanzstichtage.Length];

                    if (Bilanzstichtage.Length > 1)
                        for (int i = 0; i < Bilanzstichtage.Length - 1; i++)
                            m_Bilanzintervalle[i] = new Interval(Bilanzstichtage[i], Bilanzstichtage[i + 1], false);

                    m_Bilanzintervalle[Bilanzstichtage.Length - 1] = new Interval(Bilanzstichtage[Bilanzstichtage.Length - 1], Bilanzstichtage[Bilanzstichtage.Length - 1].AddYears(1), false);
                }
                return m_Bilanzintervalle;
            }
        }

        public Faktoreninventar Faktoreninventar { get => fi; }

        public string SzenarioName { get => fi.CurrentSzenario.name; }

        #endregion public methods
    }

    public class Zinsstruktur
    {
        #region public Felder

        public double EUR1Y;
        public double EUR3Y;
        public double EUR5Y;
        public double EUR10Y;
        public double Zinsaufschlag;

        #endregion public Felder

        #region public methods

        /// <summary>
        /// Places the 1-, 3-, 5- and 10-year rates plus Zinsaufschlag at indexes 0, 2, 4 and 9 and
        /// fills the gaps linearly, giving one value per year for ten years.
        /// </summary>
        public double[] DiskontFaktor()
        {
            double[] df = new double[10];

            df[0] = EUR1Y + Zinsaufschlag;
            df[2] = EUR3Y + Zinsaufschlag;
            df[4] = EUR5Y + Zinsaufschlag;
            df[9] = EUR10Y + Zinsaufschlag;

            Interpolation(ref df, 0, 2);
            Interpolation(ref df, 2, 4);
            Interpolation(ref df, 4, 9);

            return df;
        }

        #endregion public methods

        #region private methods

        /// <summary>
        /// Each gap value adds an equal step to its predecessor; e.g. with 0.03 at index 4 and 0.04
        /// at index 9 the step is 0.002, so indexes 5 to 8 become 0.032, 0.034, 0.036 and 0.038.
        /// </summary>
        private static void Interpolation(ref double[] df, int first, int last)
        {
            double step = (df[last] - df[first]) / (last - first);

            for (int i = first + 1; i <= last - 1; i++)
                df[i] = df[i - 1] + step;
        }

        #endregion private methods
    }

    public class WaehrungsAbsicherungComponent : SimComponent
    {
        #region public methods

        /// <summary>
        /// Nothing is set up here; all work happens per alternative in CreateEffects.
        /// </summary>
        public override void CreateComponent(SimSetup setup)
        {
        }

        /// <summary>
        /// Reads the derivative bundle for this alternative, the credit document and the threaded
        /// factor inventory from the simulation context, and adds the prepared currency-hedge
        /// effect only when Prepare returns one.
        /// </summary>
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            var ib = ((Evdavik.Aggr.InstrumentenBuendel)((BunchOfThingsAuto<SID, object>)setup.Context)["Derivate"])[ini.Alternative];
            var doc = setup.Context.Get<KreditDoc>(KS.KreditDoc);
            var fi = setup.Context.Get<IThreadedFaktoreninventar>(RF.TFI);

            var fx = SimulationWaehrungsabsicherungen.Prepare(ib, doc, fi, ini.Parent.Periods, new RFDefinitions(setup.Context.Get<Evdavik.Documents.IDocument>(Evdavik.Aggr.Ctx.Document)));

            if (fx != null)
                ini.AddEffect(fx);
        }
        #endregion public methods
    }
}
