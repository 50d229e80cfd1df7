/*
 * Holds a cap, floor or collar on a credit rate and values it directly from the credit's periods,
 * without simulation threads. ErtragEUR sums the payoff for the periods that end in a given
 * interval. Kosten returns the price only for the interval that holds the purchase date. Each
 * setter raises OnModified only when the value actually changes.
 */
using System;
using System.Windows.Forms;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.DropZone;
using norlebex.Risikofaktor;
using Evdavik.Documents;
using Evdavik.Destiny;
using norlebex.Divers;
using Evdavik.Sim;

namespace norlebex.KreditSpiegel
{
    #region ZinsCollar
    public class ZinsCollar : BaseInstrument
    {
        #region Felder

        protected System.DateTime m_AnfangWirkung;
        protected System.DateTime m_Ende;
        protected System.DateTime m_Kaufdatum;
        protected double m_Nominalhoehe;
        protected double m_Obergrenze;
        protected double m_Preis;
        protected double m_Untergrenze;

        #endregion Felder

        #region Kontruktor

        public ZinsCollar()
        {
            Waehrung = "EUR";
        }

        #endregion Kontruktor

        #region IInstrument

        public override double ErtragEUR(Interval @int, Kreditphasen k, ZinsParam z)
        {
            Interval[] intLZ = k.KreditPeriods();
            double s = 0;
            double restschuld = 0.0;

            for (int j = 0; j < intLZ.Length; j++)
            {
                if (@int.Contains(intLZ[j].ende) & this.Laufzeit.Contains(intLZ[j].anfang))
                {
                    double zins = k.Zinssatz(intLZ[j].anfang, z);
                    restschuld = k.RestschuldEUR(intLZ[j].anfang, z);
                    double nominalEUR = z.ConvertToEUR(Nominalhoehe, @int.anfang, this.Waehrung);
                    if (restschuld > 0)
                    {
                        if (zins > Obergrenze)
                            s += (zins - Obergrenze) * intLZ[j].LengthInYears * Math.Min(restschuld, nominalEUR);
                        if (zins < Untergrenze)
                            s -= (Untergrenze - zins) * intLZ[j].LengthInYears * Math.Min(restschuld, nominalEUR);
                    }
                }
            }
            return s;
        }

        public override double Kosten(Interval @int, Kreditphasen k, ZinsParam z)
        {
            return ((@int.Contains(this.Kaufdatum)) ? this.Preis : 0);
        }

        #endregion IInstrument

        #region Properties

        /// <summary>
        /// The instrument's start is the start of effect, not the purchase date.
        /// </summary>
        public override DateTime _Anfang => m_AnfangWirkung;

        public DateTime AnfangWirkung
        {
            get => m_AnfangWirkung;
            set
            { if (System.DateTime.Compare(value, m_AnfangWirkung) != 0) { m_AnfangWirkung = value; OnModified(); } }
        }

        public System.DateTime Ende
        {
            get => m_Ende;
            set
            { if (System.DateTime.Compare(value, m_Ende) != 0) { m_Ende = value; OnModified(); } }
        }

        public System.DateTime Kaufdatum
        {
            get => m_Kaufdatum;
            set
            { if (System.DateTime.Compare(value, m_Kaufdatum) != 0) { m_Kaufdatum = value; OnModified(); } }
        }

        /// <summary>
        /// Derived from AnfangWirkung and Ende, so it is left out of XML serialization.
        /// </summary>
        [XmlIgnore()]
        public norlebex.Divers.Interval Laufzeit => new norlebex.Divers.Interval(AnfangWirkung, Ende, true);

        public double Nominalhoehe
        {
            get => m_Nominalhoehe;
            set
            { if (value != m_Nominalhoehe) { m_Nominalhoehe = value; OnModified(); } }
        }

        public double Obergrenze
        {
            get => m_Obergrenze;
            set
            { if (value != m_Obergrenze) { m_Obergrenze = value; OnModified(); } }
        }

        public double Preis
        {
            get => m_Preis;
            set
            { if (value != m_Preis) { m_Preis = value; OnModified(); } }
        }

        public double Untergrenze
        {
            get => m_Untergrenze;
            set
            { if (value != m_Untergrenze) { m_Untergrenze = value; OnModified(); } }
        }

        #endregion Properties

        #region BaseInstrument

        public override IInstrumentControl CreateControl(BaseKredit bi, ErrorProvider ep, Faktoreninventar fi)
        {
            var instCtl = new FormZinsCollar();
            instCtl.SetErrorProvider(ep);
            return instCtl;
        }

        /// <summary>
        /// Sentinel bounds pick the name: the lowest possible lower bound means cap, and the
        /// highest possible upper bound means floor; when both are sentinels, the cap test wins.
        /// </summary>
        public override string GenericName(BaseKredit bi)
        {
            return (Untergrenze == double.MinValue) ? "Zins-Cap" : (Obergrenze == double.MaxValue) ? "Zins-Floor" : "Zins-Collar";
        }

        #endregion BaseInstrument
    }

    #endregion ZinsCollar

}
