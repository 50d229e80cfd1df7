/*
 * Models an interest-rate swap attached to a credit with an incoming and an outgoing leg, each
 * with its own rate definition, payment period in months and day-count calendar, active from
 * AnfangWirkung to Ende. ErtragEUR clips a query interval against that runtime and subtracts the
 * out-leg result of MyZahlung from the in-leg result. MyZahlung walks a leg's periods from
 * AnfangWirkung and prices each one on the credit's residual debt, using the rate from Zinssatz.
 * Property setters raise OnModified only when the value changes. Rate definitions forward their
 * own PropertyChanged through OnZinsModified, so edits inside a ZinsDefinition also mark the swap
 * as modified.
 */
using System;
using System.Xml.Serialization;
using norlebex.Divers;
using norlebex.Risikofaktor;

namespace norlebex.KreditSpiegel
{
    public class Swap : BaseInstrument
    {
        /// <summary>
        /// When set and the credit currency differs from Waehrung, SwapDerivatEUR gives the swap a
        /// final settlement year, the year of Ende.
        /// </summary>
        protected bool m_AbrechnungAll;
        protected DateTime m_AnfangWirkung;
        protected DateTime m_Ende;
        /// <summary>
        /// When true, Zinssatz looks up the rate one month after the requested date.
        /// </summary>
        protected bool m_InAreasFixingAbfluss;
        protected bool m_InAreasFixingOut;
        protected bool m_InAreasFixingZufluss;
        /// <summary>
        /// Names of predefined calendars for the in-leg and the out-leg; the getters replace an
        /// invalid name with the default.
        /// </summary>
        protected string m_Kalender;
        protected string m_KalenderOut;
        protected DateTime m_Kaufdatum;
        /// <summary>
        /// Payment period lengths of the in-leg and the out-leg; zero is read as 12 months.
        /// </summary>
        protected Int32 m_PeriodInMonths;
        protected Int32 m_PeriodInMonthsOut;
        /// <summary>
        /// Rate definitions of the two legs; if unset, a definition with 0.01 is created on first
        /// read.
        /// </summary>
        protected ZinsDefinition m_SwapZins;
        protected ZinsDefinition m_SwapZinsOut;

        public Swap()
        {
            // New swaps are denominated in EUR unless Waehrung is set later; MyZahlung converts
            // against it and SwapDerivatEUR compares it with the credit currency.
            Waehrung = "EUR";
        }

        public override IInstrumentControl CreateControl(BaseKredit bi,
                                                       System.Windows.Forms.ErrorProvider ep,
                                                       norlebex.Risikofaktor.Faktoreninventar fi)
        {
            // Returns a fresh FormSwap wired to the given error provider for validation messages.
            FormSwap r = new FormSwap();
            r.SetErrorProvider(ep);
            return r;
        }

        public override double ErtragEUR(Interval int_, Kreditphasen k, ZinsParam z)
        {
            // Each guard yields zero income: an invalid swap, a query interval that ends before
            // the swap starts or begins after it ends, or a runtime of zero months.
            if (!IsValid()) return 0;
            if (DateTime.Compare(int_.ende, this.AnfangWirkung) < 0) return 0;
            if (DateTime.Compare(int_.anfang, this.Ende) > 0) return 0;
            if (Laufzeit.TotalMonths == 0) return 0;

            // Net income is in-leg minus out-leg, both in the credit currency; for example, an
            // in-leg of 30 and an out-leg of 20 give 10.
            return MyZahlung(int_, k, k.kredit.waehrung, this.PeriodInMonths, this.SwapZins, z, this.Kalender)
                  - MyZahlung(int_, k, k.kredit.waehrung, this.PeriodInMonthsOut, this.SwapZinsOut, z, this.KalenderOut);
        }

        public override string GenericName(BaseKredit bi)
        {
            return "Swap";
        }

        /// <summary>
        /// Reading SwapZins creates a default definition if none is set, while the out-leg is read
        /// through its field and is skipped when null.
        /// </summary>
        public override bool HasZinsReference(string zins)
        {
            // Both the in-leg and the out-leg rate are checked.
            return zins.Equals(this.SwapZins.Varzins)
                || (m_SwapZinsOut != null && zins.Equals(m_SwapZinsOut.Varzins));
        }

        /// <summary>
        /// Always true here; a subclass can override it to make ErtragEUR return zero.
        /// </summary>
        public virtual bool IsValid()
        {
            return true;
        }

        /// <summary>
        /// Alle Kosten
        /// </summary>
        public override double Kosten(Interval int_, Kreditphasen k, ZinsParam z)
        {
            // Swaps add no costs here; their effect is reported through ErtragEUR.
            return 0;
        }

        protected double MyZahlung(Interval @int, Kreditphasen k, String kreditwaehrung, Int32 PeriodInMonths, ZinsDefinition z, ZinsParam zp, String kalender)
        {
            TimeSpan dayspan = new TimeSpan(1, 0, 0, 0);
            DateTime ci = this.AnfangWirkung.Date;  // Zinsobjekt bestimmt die Zahlungsintensitaet
            // With a zero period, AddMonths would not move ci and the skip loop could not end, so
            // zero is read as 12 months, as in the property getters.
            if (PeriodInMonths == 0) PeriodInMonths = 12;
            DateTime ende_z = ci.AddMonths(PeriodInMonths).Subtract(dayspan); // Ende Zinsobjekt
            // Skips whole periods that end before the interval. With a start on 15 January and 6
            // months, the first period ends on 14 July; if @int starts later, ci moves to 15 July
            // and the check repeats.
            while (DateTime.Compare(ende_z, @int.anfang) < 0)
            {
                ci = ci.AddMonths(PeriodInMonths);
                ende_z = ci.AddMonths(PeriodInMonths).Subtract(dayspan);
            }

            double erg = 0;
            // Stops at the first period ending after @int or on or after Ende, so a period that
            // ends exactly on Ende is not paid.
            while (DateTime.Compare(ende_z, @int.ende) <= 0 & DateTime.Compare(ende_z, Ende) < 0)
            {
                // The residual debt at period start is converted into the swap currency at the
                // swap start and back at the year of the period start, so exchange moves between
                // those two points change the amount.
                double rs = k.Restschuld(ci, zp);
                double b = zp.ConvertFromTo(rs, this.AnfangWirkung, kreditwaehrung, Waehrung);
                b = zp.ConvertFromTo(b,  zp.DateToYear(ci), Waehrung, kreditwaehrung);

                // The amount is converted debt times the rate at period end times the calendar
                // year share; for example, 1,000,000 × 0.02 × 0.5 = 10,000.
                if (@int.Contains(ende_z))
                    erg += b * Zinssatz(z, zp, ende_z, _Anfang) * Evdavik.Aggr.Kalender.Predefined(kalender).YearShare(ci, PeriodInMonths);

                ci = ci.AddMonths(PeriodInMonths);
                ende_z = ci.AddMonths(PeriodInMonths).Subtract(dayspan);

            }
            return erg;
        }

        protected void OnZinsModified(object sender, System.ComponentModel.PropertyChangedEventArgs args)
        {
            OnModified();
        }

        protected virtual DateTime SwapAllStartDate()
        {
            return this.Kaufdatum;
        }

        /// <summary>
        /// Rates come from the parameter set at the given date, relative to startReference; with
        /// InAreasFixingAbfluss the date is moved one month later.
        /// </summary>
        public double Zinssatz(ZinsDefinition z, ZinsParam zp, DateTime at, DateTime startReference)
        {
            if (InAreasFixingAbfluss)
                return zp.ZinsEWAt(z, at.AddMonths(1), startReference);
            else
                return zp.ZinsEWAt(z, at, startReference);
        }

        /// <summary>
        /// Exposes the effective start, which MyZahlung passes as the reference date for rate
        /// lookups.
        /// </summary>
        public override DateTime _Anfang
        {
            get
            {
                return m_AnfangWirkung;
            }
        }

        [XmlAttribute]
        public Boolean AbrechnungAll
        {
            get { return m_AbrechnungAll; }
            set
            {
                // This setter and the ones below call OnModified only when the value changes, so
                // assigning the same value raises no notification.
                if (m_AbrechnungAll != value)
                {
                    m_AbrechnungAll = value;
                    OnModified();
                }
            }
        }

        public DateTime AnfangWirkung
        {
            get { return m_AnfangWirkung; }
            set
            {
                if (DateTime.Compare(m_AnfangWirkung, value) != 0)
                {
                    m_AnfangWirkung = value;
                    OnModified();
                }
            }
        }

        public DateTime Ende
        {
            get { return m_Ende; }
            set
            {
                if (DateTime.Compare(m_Ende, value) != 0)
                {
                    m_Ende = value;
                    OnModified();
                }
            }
        }

        [XmlAttribute]
        public Boolean InAreasFixingAbfluss
        {
            get { return m_InAreasFixingAbfluss; }
            set
            {
                if (m_InAreasFixingAbfluss != value)
                {
                    m_InAreasFixingAbfluss = value;
                    OnModified();
                }
            }
        }

        [XmlAttribute]
        public Boolean InAreasFixingOut
        {
            get { return m_InAreasFixingOut; }
            set
            {
                if (m_InAreasFixingOut != value)
                {
                    m_InAreasFixingOut = value;
                    OnModified();
                }
            }
        }

        [XmlAttribute]
        public Boolean InAreasFixingZufluss
        {
            get { return m_InAreasFixingZufluss; }
            set
            {
                if (m_InAreasFixingZufluss != value)
                {
                    m_InAreasFixingZufluss = value;
                    OnModified();
                }
            }
        }

        [XmlAttribute]
        public String Kalender
        {
            get
            {
                // An invalid name is replaced by the default on read and stored without raising
                // OnModified.
                if (!Evdavik.Aggr.Kalender.IsValid(m_Kalender)) m_Kalender = Evdavik.Aggr.Kalender.Default;
                return m_Kalender;
            }
            set
            {
                if (m_Kalender != value)
                {
                    m_Kalender = value;
                    OnModified();
                }
            }
        }

        [XmlAttribute]
        public String KalenderOut
        {
            get
            {
                if (!Evdavik.Aggr.Kalender.IsValid(m_KalenderOut)) m_KalenderOut = Evdavik.Aggr.Kalender.Default;
                return m_KalenderOut;
            }
            set
            {
                if (m_KalenderOut != value)
                {
                    m_KalenderOut = value;
                    OnModified();
                }
            }
        }

        public DateTime Kaufdatum
        {
            get { return m_Kaufdatum; }
            set
            {
                if (DateTime.Compare(m_Kaufdatum, value) != 0)
                {
                    m_Kaufdatum = value;
                    OnModified();
                }
            }
        }

        /// <summary>
        /// Not serialized because it is derived from AnfangWirkung and Ende.
        /// </summary>
        [XmlIgnore]
        public Interval Laufzeit
        {
            get
            {
                return new Interval(AnfangWirkung, Ende, true);
            }
        }

        [XmlAttribute]
        public Int32 PeriodInMonths
        {
            get
            {
                // Zero, including the unset default, is stored back as 12 on read without raising
                // OnModified.
                if (m_PeriodInMonths == 0) m_PeriodInMonths = 12;
                return m_PeriodInMonths;
            }
            set
            {
                if (m_PeriodInMonths != value)
                {
                    m_PeriodInMonths = value;
                    OnModified();
                }
            }
        }

        [XmlAttribute]
        public Int32 PeriodInMonthsOut
        {
            get
            {
                if (m_PeriodInMonthsOut == 0) m_PeriodInMonthsOut = 12; 
                return m_PeriodInMonthsOut;
            }
            set
            {
                if (m_PeriodInMonthsOut != value)
                {
                    m_PeriodInMonthsOut = value;
                    OnModified();
                }
            }
        }

        public ZinsDefinition SwapZins
        {
            get
            {
                // Goes through the setter, so the default 0.01 definition gets subscribed and
                // OnModified fires on the first read.
                if (m_SwapZins == null) SwapZins = new ZinsDefinition(0.01);
                return m_SwapZins;
            }
            set
            {
                if (value != m_SwapZins)
                {
                    // The old definition is unsubscribed before it is replaced, so its later
                    // changes no longer mark this swap as modified.
                    if (m_SwapZins != null) m_SwapZins.PropertyChanged -= OnZinsModified;
                    m_SwapZins = value;
                    if (m_SwapZins != null) m_SwapZins.PropertyChanged += OnZinsModified;
                    OnModified();
                }
            }
        }

        public ZinsDefinition SwapZinsOut
        {
            get
            {
                if (m_SwapZinsOut == null) SwapZinsOut = new ZinsDefinition(0.01);
                return m_SwapZinsOut;
            }
            set
            {
                if (value != m_SwapZinsOut)
                {
                    if (m_SwapZinsOut != null) m_SwapZinsOut.PropertyChanged -= OnZinsModified;
                    m_SwapZinsOut = value;
                    if (m_SwapZinsOut != null) m_SwapZinsOut.PropertyChanged += OnZinsModified;
                    OnModified();
                }
            }
        }
    }
}
