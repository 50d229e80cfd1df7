/*
 * Plain data objects for a property and its sale, risks, costs and contracts, built to be edited
 * through data binding. Each class raises PropertyChanged from its own setters. Each also forwards
 * change events from the Cabinet objects it holds, re-raising them under its own property name.
 * Most Cabinet-typed properties create a default Cabinet when first read while null, so callers
 * can read them without a null check. Sales also watches its BindingList of SaleMultiplier items,
 * so an edit inside one multiplier reaches Sales listeners as a "Multipliers" change.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using Evdavik.Distribution;
using norlebex.uprofil.data;

namespace norlebex.Immo
{
    /// <summary>
    /// Holds a position string and two Cabinet values. A change inside either Cabinet is reported
    /// as a change of abschlag or dauer on this object.
    /// </summary>
    public class AssetSale : INotifyPropertyChanged
    {
        private string m_position;
        private Cabinet m_abschlag;
        private Cabinet m_dauer;

        /// <summary>
        /// The defaults go through the property setters rather than the fields, so both Cabinets
        /// are subscribed from the start. The resulting defaults are abschlag with FixedValue 1.0
        /// and dauer with FixedValue 0.0.
        /// </summary>
        public AssetSale()
        {
            abschlag = new Cabinet() { FixedValue = 1.0 };
            dauer = new Cabinet() { FixedValue = 0.0 };
        }

        /// <summary>
        /// Never returns null. If the field is null, the getter assigns a new Cabinet through the
        /// setter, which also attaches the forwarding handler. Because that assignment only sets
        /// the field and subscribes, reading the property raises no PropertyChanged event.
        /// </summary>
        public Cabinet abschlag
        {
            get
            {
                if (m_abschlag == null)
                    abschlag = new Cabinet();
                return m_abschlag;
            }
            set
            {
                // Detaching from the old Cabinet before replacing it keeps a discarded instance
                // from still raising "abschlag" here. A new delegate built from the same method
                // and target compares equal to the one added earlier, so the removal matches it.
                if (m_abschlag != null)
                    m_abschlag.PropertyChanged -= new PropertyChangedEventHandler(m_abschlag_PropertyChanged);
                m_abschlag = value;
                if (m_abschlag != null)                
                    m_abschlag.PropertyChanged += new PropertyChangedEventHandler(m_abschlag_PropertyChanged);                
            }
        }

        public Cabinet dauer
        {
            get
            {
                if (m_dauer == null)
                    dauer = new Cabinet();
                return m_dauer;
            }
            set
            {
                if (m_dauer != null)
                    m_dauer.PropertyChanged -= new PropertyChangedEventHandler(m_dauer_PropertyChanged);
                m_dauer = value;
                if (m_dauer != null)
                    m_dauer.PropertyChanged += new PropertyChangedEventHandler(m_dauer_PropertyChanged);
            }
        }

        /// <summary>
        /// Re-raises any change inside the current abschlag Cabinet as a change of "abschlag". The
        /// inner property name is dropped.
        /// </summary>
        private void m_abschlag_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged("abschlag");
        }

        private void m_dauer_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged("dauer");
        }

        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises the event only when a listener is attached. With no subscribers the call does
        /// nothing.
        /// </summary>
        protected void OnPropertyChanged(string key)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(key));
        }

        public string position
        {
            get
            {
                return m_position;
            }
            set
            {
                // Assigning an equal string raises no event, because string != compares by value.
                if (m_position != value)
                {
                    m_position = value;
                    OnPropertyChanged("position");
                }
            }
        }

        #endregion
    }

    /// <summary>
    /// Only damage and duration raise PropertyChanged. wkt, description, RentReduktion and
    /// CostReduktion are auto-properties and stay silent when changed.
    /// </summary>
    [DebuggerDisplay("Cost : {cid}")]
    public class BuildingRisk : INotifyPropertyChanged
    {
        private Cabinet m_damage;
        private Cabinet m_duration;

        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion

        /// <summary>
        /// The DisplayName attributes provide the labels that designers and property grids show in
        /// place of the member names.
        /// </summary>
        [DisplayName("Wahrscheinlichkeit")] public double wkt { get; set; }
        [DisplayName("Beschreibung")] public string description { get; set; }
        [DisplayName("Mietminderung")] public double RentReduktion { get; set; }
        [DisplayName("Kostenminderung")] public double CostReduktion { get; set; }

        /// <summary>
        /// Same lazy create-and-subscribe pattern as the other Cabinet properties. A change inside
        /// the held Cabinet surfaces as "damage".
        /// </summary>
        [DisplayName("Schaden")] public Cabinet damage
        {
            get
            {
                if (m_damage == null)
                    damage = new Cabinet();
                return m_damage;
            }
            set
            {
                if (m_damage != null)
                    m_damage.PropertyChanged -= new PropertyChangedEventHandler(m_damage_PropertyChanged);
                m_damage = value;
                if (m_damage != null)
                    m_damage.PropertyChanged += new PropertyChangedEventHandler(m_damage_PropertyChanged);
            }
        }

        [DisplayName("Dauer")] public Cabinet duration
        {
            get
            {
                if (m_duration == null)
                    duration = new Cabinet();
                return m_duration;
            }
            set
            {
                if (m_duration != null)
                    m_duration.PropertyChanged -= new PropertyChangedEventHandler(m_duration_PropertyChanged);
                m_duration = value;
                if (m_duration != null)
                    m_duration.PropertyChanged += new PropertyChangedEventHandler(m_duration_PropertyChanged);
            }
        }

        private void m_damage_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged("damage");
        }

        private void m_duration_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged("duration");
        }

        protected void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }
    }

    /// <summary>
    /// Groups the sale settings. Its change notification covers only Verkauf and edits inside items
    /// already in Multipliers.
    /// </summary>
    public class Sales : INotifyPropertyChanged
    {
        /// <summary>
        /// These four Cabinets are plain auto-properties with no subscription. Changes inside them,
        /// or replacing them, raise nothing on Sales, and setting one to null leaves it null.
        /// </summary>
        public Cabinet Nebenkosten { get; set; }
        public Cabinet DauerNotverkauf { get; set; }
        public Cabinet AbschlagNotverkauf { get; set; }
        public Cabinet NebenkostenRelative { get; set; }

        public bool DirectMultiplier { get; set; }

        /// <summary>
        /// Multipliers is assigned through its setter, and that setter already attaches
        /// Multipliers_ListChanged before the next line runs.
        /// </summary>
        public Sales()
        {
            Multipliers = new BindingList<SaleMultiplier>();
            Multipliers.ListChanged += new ListChangedEventHandler(Multipliers_ListChanged);

            Nebenkosten = new Cabinet();
            DauerNotverkauf = new Cabinet();
            AbschlagNotverkauf = new Cabinet();
            NebenkostenRelative = new Cabinet();

            // Written to the field directly, so construction raises no "Verkauf" event.
            m_Verkauf = DateTime.Now;
        }

        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        private DateTime m_Verkauf;
        public DateTime Verkauf
        {
            get
            {
                return m_Verkauf;
            }
            set
            {
                if (m_Verkauf != value)
                {
                    m_Verkauf = value;
                    OnPropertyChanged("Verkauf");
                }
            }
        }

        private BindingList<SaleMultiplier> m_Multipliers;
        /// <summary>
        /// May be set to null. After that the indexer throws, because Where is called on a null
        /// source.
        /// </summary>
        public BindingList<SaleMultiplier> Multipliers
        {
            get
            {
                return m_Multipliers;
            }
            // Moves the ListChanged subscription from the old list to the new one. Item edits in a
            // replaced list then stop reaching this object.
            set
            {
                if (m_Multipliers != null)
                    m_Multipliers.ListChanged -= new ListChangedEventHandler(Multipliers_ListChanged);
                m_Multipliers = value;
                if (m_Multipliers != null)
                    m_Multipliers.ListChanged += new ListChangedEventHandler(Multipliers_ListChanged);
            }
        }

        /// <summary>
        /// Returns the first multiplier whose kind equals the argument, or null when none matches.
        /// With duplicate kinds, later matches are never returned. A null argument matches items
        /// whose kind is still null, which is the SaleMultiplier default.
        /// </summary>
        public SaleMultiplier this[string kind]
        {
            get
            {
                return m_Multipliers.Where(x => x.kind == kind).FirstOrDefault();
            }
        }

        /// <summary>
        /// BindingList reports ItemChanged when an item raises PropertyChanged. So an edit such as
        /// setting rentedprice on a contained SaleMultiplier ends up as a "Multipliers" event here.
        /// </summary>
        private void Multipliers_ListChanged(object sender, ListChangedEventArgs e)
        {
            // Adds, removes and resets fall outside this check, so changing the list's membership
            // raises no "Multipliers" event.
            if (e.ListChangedType == ListChangedType.ItemChanged)
            {
                OnPropertyChanged("Multipliers");
            }
        }

        #endregion
    }

    /// <summary>
    /// Price multiplier for one kind of sale, with separate reference and price settings for the
    /// rented and unrented state. The defaults are "cold" references, "Zero" prices and 0.0 fix
    /// prices.
    /// </summary>
    public class SaleMultiplier : INotifyPropertyChanged
    {
        private string m_rentedreference;
        private string m_rentedprice;
        private double m_rentedfixprice;
        private string m_unrentedreference;
        private string m_unrentedprice;
        private double m_unrentedfixprice;
        private string m_kind;
        private string m_rlz;
        private Cabinet m_risikozuschlag;
        private Cabinet m_abschlag;
        private Cabinet m_aufschlag;

        /// <summary>
        /// kind and rlz keep their default null, and all three Cabinets are left null until their
        /// getters create them.
        /// </summary>
        public SaleMultiplier()
        {
            m_rentedreference = "cold";
            m_unrentedreference = "cold";

            m_rentedprice = "Zero";
            m_rentedfixprice = 0.0;
            m_unrentedprice = "Zero";
            m_unrentedfixprice = 0.0;
        }
        /// <summary>
        /// Each setter raises only when the value differs. For the double properties, a NaN never
        /// equals itself, so assigning NaN raises the event on every assignment.
        /// </summary>
        public double rentedfixprice { get { return m_rentedfixprice; } set { if (m_rentedfixprice != value) { m_rentedfixprice = value; OnPropertyChanged("rentedfixprice"); } } }
        public string rentedreference { get { return m_rentedreference; } set { if (m_rentedreference != value) { m_rentedreference = value; OnPropertyChanged("rentedreference"); } } }
        public string rentedprice { get { return m_rentedprice; } set { if (m_rentedprice != value) { m_rentedprice = value; OnPropertyChanged("rentedprice"); } } }
        public string unrentedreference { get { return m_unrentedreference; } set { if (m_unrentedreference != value) { m_unrentedreference = value; OnPropertyChanged("unrentedreference"); } } }

        public string unrentedprice { get { return m_unrentedprice; } set { if (m_unrentedprice != value) { m_unrentedprice = value; OnPropertyChanged("unrentedprice"); } } }
        public double unrentedfixprice { get { return m_unrentedfixprice; } set { if (m_unrentedfixprice != value) { m_unrentedfixprice = value; OnPropertyChanged("unrentedfixprice"); } } }
        public string kind { get { return m_kind; } set { if (m_kind != value) { m_kind = value; OnPropertyChanged("kind"); } } }
        public string rlz { get { return m_rlz; } set { if (m_rlz != value) { m_rlz = value; OnPropertyChanged("rlz"); } } }

        /// <summary>
        /// Created lazily as a plain Cabinet. Its change handler is m_faktor_PropertyChanged, which
        /// is the handler that reports "risikozuschlag".
        /// </summary>
        public Cabinet risikozuschlag
        {
            get
            {
                if (m_risikozuschlag == null)
                    risikozuschlag = new Cabinet();
                return m_risikozuschlag;
            }
            set
            {
                if (m_risikozuschlag != null)
                    m_risikozuschlag.PropertyChanged -= new PropertyChangedEventHandler(m_faktor_PropertyChanged);
                m_risikozuschlag = value;
                if (m_risikozuschlag != null)
                    m_risikozuschlag.PropertyChanged += new PropertyChangedEventHandler(m_faktor_PropertyChanged);
            }
        }

        private void m_faktor_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged("risikozuschlag");
        }

        public Cabinet abschlag
        {
            get
            {
                if (m_abschlag == null)
                    abschlag = new Cabinet();
                return m_abschlag;
            }
            set
            {
                if (m_abschlag != null)
                    m_abschlag.PropertyChanged -= new PropertyChangedEventHandler(m_abschlag_PropertyChanged);
                m_abschlag = value;
                if (m_abschlag != null)
                    m_abschlag.PropertyChanged += new PropertyChangedEventHandler(m_abschlag_PropertyChanged);
            }
        }

        /// <summary>
        /// Unlike risikozuschlag and abschlag, the lazily created default here has FixedValue 1.
        /// That value applies only when the getter finds the field null, not when null is assigned
        /// and read back later.
        /// </summary>
        public Cabinet aufschlag
        {
            get
            {
                if (m_aufschlag == null)
                    aufschlag = new Cabinet() { FixedValue = 1 };
                return m_aufschlag;
            }
            set
            {
                if (m_aufschlag != null)
                    m_aufschlag.PropertyChanged -= new PropertyChangedEventHandler(m_aufschlag_PropertyChanged);
                m_aufschlag = value;
                if (m_aufschlag != null)
                    m_aufschlag.PropertyChanged += new PropertyChangedEventHandler(m_aufschlag_PropertyChanged);
            }
        }

        private void m_abschlag_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged("abschlag");
        }

        private void m_aufschlag_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged("aufschlag");
        }



        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        #endregion
    }

    /// <summary>
    /// cid, from and tomonth are auto-properties and raise no events. Only changes to price, or
    /// changes inside it, reach listeners.
    /// </summary>
    [DebuggerDisplay("Cost : {cid}")]
    public class BuildingCost : INotifyPropertyChanged
    {
        private Cabinet m_price;

        public string cid { get; set; }
        public int from { get; set; }
        public int tomonth { get; set; }

        /// <summary>
        /// Same lazy pattern as Cost.price. Reading it never yields null, and an edit inside the
        /// Cabinet is reported as "price".
        /// </summary>
        public Cabinet price
        {
            get
            {
                if (m_price == null)
                    price = new Cabinet();
                return m_price;
            }
            set
            {
                if (m_price != null)
                    m_price.PropertyChanged -= new PropertyChangedEventHandler(m_price_PropertyChanged);
                m_price = value;
                if (m_price != null)
                    m_price.PropertyChanged += new PropertyChangedEventHandler(m_price_PropertyChanged);
            }
        }

        private void m_price_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged("price");
        }



        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        #endregion
    }

    /// <summary>
    /// Describes a contract. Rent, Rent2 and Costs are public fields, not properties, so data
    /// binding and change notification do not cover them.
    /// </summary>
    public class KnownContract : INotifyPropertyChanged
    {
        private string m_contractor;
        [DisplayName("Vertragsvorlage")] public string Prototype { get; set; }
        public RentalRoll Rent;
        public RentalRoll Rent2;
        public CostList Costs;

        [DisplayName("Mieter")] public string contractor
        {
            get
            {
                return m_contractor;
            }
            // Unlike the other setters here, this one raises "contractor" on every assignment,
            // including one that leaves the value unchanged.
            set
            {
                if (m_contractor != value)
                {
                    m_contractor = value;
                }
                OnPropertyChanged("contractor");
            }
        }

        /// <summary>
        /// These auto-properties raise no PropertyChanged; only contractor notifies listeners.
        /// </summary>
        [DisplayName("Beginn")] public System.DateTime Vertragsbeginn { get; set; }
        [DisplayName("Nicht abziehbare Vorsteuer")] public bool NondeductableVAT { get; set; }
        [DisplayName("Laufzeit (Monate)")] public int Vertragslaufzeit { get; set; }
        [DisplayName("Optionslaufzeit (Monate)")] public int Optionslaufzeit { get; set; }
        [DisplayName("Anzahl Optionen")] public int Optionsanzahl { get; set; }
        [DisplayName("Anzahl Verträge")] public int ContractCount { get; set; }

        /// <summary>
        /// Starts at 1, so a new contract counts as one contract until ContractCount is set.
        /// </summary>
        public KnownContract()
        {
            ContractCount = 1;
        }

        /// <summary>
        /// Derived from ContractCount, so it is excluded from XML serialization and has no setter.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        [DisplayName("Anzahl Verträge (mind. 1)")] public int RealContractCount
        {
            // Clamps the count to at least 1. For example, 0 or -3 gives 1, and 4 gives 4.
            get
            {
                if (ContractCount >= 2)
                    return ContractCount;
                return 1;
            }
        }



        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string property)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(property));
        }

        #endregion
    }

    /// <summary>
    /// Same shape as BuildingCost but without the month range. Its DisplayName labels are used for
    /// editing.
    /// </summary>
    [DebuggerDisplay("Cost : {cid}")]
    public class Cost : INotifyPropertyChanged
    {
        private Cabinet m_price;

        [DisplayName("Klasse")] public string cid { get; set; }
        /// <summary>
        /// Never returns null. Replacing the Cabinet moves the forwarding handler to the new
        /// instance, and a change inside it is reported as "price".
        /// </summary>
        [DisplayName("Höhe")] public Cabinet price
        {
            get
            {
                if (m_price == null)
                    price = new Cabinet();
                return m_price;
            }
            set
            {
                if (m_price != null)
                    m_price.PropertyChanged -= new PropertyChangedEventHandler(m_price_PropertyChanged);
                m_price = value;
                if (m_price != null)
                    m_price.PropertyChanged += new PropertyChangedEventHandler(m_price_PropertyChanged);
            }
        }

        private void m_price_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged("price");
        }



        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        #endregion
    }
}
