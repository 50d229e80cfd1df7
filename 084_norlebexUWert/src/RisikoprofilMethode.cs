using System.ComponentModel;
using System.Xml.Serialization;
// using Evdavik.Framework.UniversalDB;
// using Evdavik.Framework.UniversalDB.Rechnungswesen;

namespace norlebex.UWert
{
    /// <summary>
    /// Risikoprofil:  Rechnungswesengröße zu der die entsprechende Risiko-Cluster gehören (z.B. EBT)
    /// </summary>
    public class RisikoprofilMethode : INotifyPropertyChanged
    {
        private string m_Position;

        private bool m_Risikogerecht;

        public RisikoprofilMethode()
        {
            // The default position is EBIT. No view can be attached yet, so the event raised here
            // reaches no one.
            Position = Positionen.EBIT;
        }
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        /// <summary>
        /// Only DiskontFaktorComputed reads wd, so the other methods accept a null wd. Computed
        /// gives the risk-adjusted factor minus one, e.g. 1.08 gives 0.08. Methods other than the
        /// two factor ones yield NaN, which callers must test with double.IsNaN.
        /// </summary>
        public double PESimDiskontFakt(WACCData wd)
        {
            if (PESimBewertMethode == BewertMethod.DiskontFaktorManual)
                return PESimDiskontFaktManual;
            else if (PESimBewertMethode == BewertMethod.DiskontFaktorComputed)
                return wd.DiskontFaktRisikoAdjust - 1;
            else
                return double.NaN;
        }

        /// <summary>
        /// Bewertungsmethode für die PE-Simulation
        /// </summary>
        [XmlElement("BewertMethod")]      //wegen Backward-Compatibility
        public BewertMethod PESimBewertMethode { get; set; }
        /// <summary>
        /// Diskontierungsfaktor für PE-Simulation, wenn BewertMethode = Manual
        /// </summary>
        public double PESimDiskontFaktManual { get; set; }
        /// <summary>
        /// für PE-Simulation
        /// </summary>
        public double PESimQuantilNiveau { get; set; }

        /// <summary>
        /// Position im Rechnungswesen
        /// </summary>
        public string Position
        {
            get { return m_Position; }
            set
            {
                if (value != m_Position)
                {
                    m_Position = value;
                    this.OnPropertyChanged("Position");
                }
            }
        }
        /// <summary>
        /// This is looked up from m_Position on every read. No change event is raised for Bemessung
        /// when Position changes.
        /// </summary>
        public Bemessungsgrundlage Bemessung { get { return Bemessungsgrundlage.FindMember(m_Position); } }

        /// <summary>
        /// zeigt an, ob syst. Risiken dieses Risikoprofils
        /// bereits bei der Ermittlung von Risikozuschlag berücksichtigt wurden
        /// </summary>
        public bool Risikogerecht
        {
            get { return m_Risikogerecht; }
            set
            {
                if (value != m_Risikogerecht)
                {
                    m_Risikogerecht = value;
                    this.OnPropertyChanged("Risikogerecht");
                }
            }
        }

        /// <summary>
        /// Only General is fixed at 0. The other members are numbered by order, so inserting one
        /// shifts the values of all that follow.
        /// </summary>
        public enum BewertMethod
        {
            General = 0,
            DiskontEigenkapital,
            QuantilNiveauManual,
            DiskontFaktorManual,        //Diskontierungsfaktor wird manuell vorgegeben
            DiskontFaktorComputed,      //Diskontierungsfaktor aus risikoadjustiertem Diskontfaktor
            Variationskoeffizient
        }
    }
}
