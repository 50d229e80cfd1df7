using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Properties;

namespace teldarel.data
{
    /// <summary>Owner of a statement series: the document (custom) and its statement parameters (param).</summary>
    public interface IJAManager
    {
        object custom { get; }
        JAParameter param { get; }
    }

    /// <summary>
    /// One annual statement (Jahresabschluss): the values of the JA template's positions for one
    /// closing date, linked to the statement of the year before.
    /// </summary>
    [XmlInclude(typeof(Planjahr))]
    public class Jahresabschluss : PropertyProvider, ICopyFrom
    {
        [XmlIgnore] public Jahresabschluss Vorjahr { get; set; }
        [XmlIgnore] public IJAManager JAManager { get; set; }
        DateTime m_enddate = new DateTime(DateTime.Now.Year - 1, 12, 31);
        /// <summary>Closing date; a change raises Rename.</summary>
        [XmlAttribute] public DateTime enddate { get { return m_enddate; } set { if (m_enddate == value) return; m_enddate = value; Rename?.Invoke(this); } }

        public DateTime Stichtag { get { return enddate; } set { enddate = value; } }
        public DateTime stichtag { get { return enddate; } }
        /// <summary>First day of the business year: the day after the previous closing, else one year before the closing.</summary>
        public DateTime startdate { get { return Vorjahr != null ? Vorjahr.enddate.AddDays(1) : enddate.AddYears(-1).AddDays(1); } }
        public string jahrgang { get { return enddate.Year.ToString(); } }
        /// <summary>Format of the label, applied to the closing date (default: the year).</summary>
        [XmlIgnore] public string bezeichnungformat { get; set; }
        /// <summary>Label of the statement: the closing date in bezeichnungformat, by default its year.</summary>
        public string bezeichnung { get { return string.Format(bezeichnungformat ?? "{0:yyyy}", enddate); } }
        /// <summary>Whether the link to the previous year is fixed (the previous year is not recomputed).</summary>
        [XmlIgnore] public bool IsPrevPinned { get; set; }

        /// <summary>Raised when the label (closing date) changes.</summary>
        public event Action<Jahresabschluss> Rename;

        public double get_Item(string key) { return this[key]; }
        public double j(string key) { return this[key]; }
        public void j(string key, double value) { this[key] = value; }

        /// <summary>Adds the statement's label to a print comment.</summary>
        public void PrintComment(ref string comment)
        {
            comment = string.IsNullOrEmpty(comment) ? bezeichnung : comment + " " + bezeichnung;
        }

        double Anteil(string position) { return this[position] / this["umsatz"]; }
        public double MaterialProUmsatz { get { return Anteil("materialaufwand"); } }
        public double PersonalkostenProUmsatz { get { return Anteil("personalaufwand"); } }
        public double SonstigeKostenProUmsatz { get { return Anteil("sonstigeraufwand"); } }
        public double AfaProUmsatz { get { return Anteil("abschreibungen"); } }
        public double ZinsProUmsatz { get { return Anteil("zinsaufwendungen"); } }
        public void set_Item(string key, double value) { this[key] = value; }

        /// <summary>Value of the position in the year before; 0 for the first year.</summary>
        public double VorjahrValue(string key) { return Vorjahr == null ? 0 : Vorjahr[key]; }
        /// <summary>No entered figure: every double data member is 0 (026 IKImport dates empty plan slots).</summary>
        public bool IsEmpty() { return Template == null || !Template.GetTemplates().OfType<PropertyDataTemplate<double>>().Any(t => this[t.Name] != 0); }

        /// <summary>Links the statement to its series and to the previous statement.</summary>
        public virtual void SetJAManager(IJAManager manager, Jahresabschluss vorjahr, bool bIsFirstYear)
        {
            JAManager = manager;
            Vorjahr = bIsFirstYear ? null : vorjahr;
        }

        /// <summary>Moves the balance sheet date by the given number of years (a copy becomes the next plan year).</summary>
        public void AddYears(int years) { enddate = enddate.AddYears(years); }

        public override string ToString() { return bezeichnung; }

        // a copy of the positions this statement can write (032 ImpactPeriod.Reset restores a trial year from its original)
        bool ICopyFrom.CanFastCopy(Type source) { return false; }
        void ICopyFrom.CopyFrom(PropertyProvider source) { Jahresabschluesse.CopyWhatPossible(source, this); }
        void ICopyFrom.CopyDoubleFrom(PropertyProvider source) { Jahresabschluesse.CopyWhatPossible(source, this); }
        void ICopyFrom.InitializeCopy(ProviderTemplate Template, bool bSave) { }
    }

    /// <summary>
    /// The statements of one document (actual or plan), oldest first; each statement knows its
    /// previous year.
    /// </summary>
    [XmlRoot("Jahresabschluesse")]
    public class Jahresabschluesse : IJAManager, IEnumerable<Jahresabschluss>, IJahresabschluesse
    {
        protected readonly List<Jahresabschluss> m_list = new List<Jahresabschluss>();

        public Jahresabschluesse() { }
        public Jahresabschluesse(ProviderTemplate template, object custom = null, JAParameter param = null)
        {
            m_template = template; this.custom = custom; this.param = param;
        }

        ProviderTemplate m_template;
        /// <summary>Template of the statements; setting it gives loaded statements (without template) this one, so their saved values are read.</summary>
        [XmlIgnore] public ProviderTemplate Template
        {
            get { return m_template; }
            set
            {
                m_template = value;
                if (value != null)
                    foreach (var ja in m_list)
                        if (ja.Template == null) ja.Template = value;
            }
        }
        Jahresabschluesse m_ist;
        /// <summary>The actual series whose latest year the first plan year follows (set on the plan series).</summary>
        [XmlIgnore] public Jahresabschluesse Ist { get { return m_ist; } set { m_ist = value; Relink(); } }
        [XmlIgnore] public object custom { get; set; }
        JAParameter m_param;
        /// <summary>Statement parameters: as set, else those of the owning document.</summary>
        [XmlIgnore] public JAParameter param { get { return m_param ?? (custom as Evdavik.Documents.IReadonlyDoc)?.Get(JA.JAPARAMETER); } set { m_param = value; } }

        [XmlElement("Jahresabschluss")]
        public Jahresabschluss[] list
        {
            get { return m_list.ToArray(); }
            set { m_list.Clear(); if (value != null) m_list.AddRange(value); Relink(); }
        }

        [XmlIgnore] public Jahresabschluss[] ItemArray { get { return m_list.ToArray(); } }
        public int Count { get { return m_list.Count; } }
        public int Length { get { return m_list.Count; } }
        public Jahresabschluss this[int index] { get { return m_list[index]; } }
        public int IndexOf(Jahresabschluss ja) { return m_list.IndexOf(ja); }

        /// <summary>Raised after a statement was added, deleted, or moved to a new index.</summary>
        public event Action<Jahresabschluss> AddJahresabschluss, DeleteJahresabschluss;
        public event Action<Jahresabschluss, int> MoveJahresabschluss;

        /// <summary>A new statement of the series' template (not yet added).</summary>
        public Jahresabschluss CreateJahresabschluss()
        {
            var ja = (Jahresabschluss)Template.CreateProvider(true);
            ja.SetJAManager(this, letzter(), m_list.Count == 0);
            if (m_list.Count > 0)
                ja.enddate = letzter().enddate.AddYears(1);
            return ja;
        }

        public void Add(Jahresabschluss ja)
        {
            m_list.Add(ja);
            Relink();
            AddJahresabschluss?.Invoke(ja);
            int i = m_list.IndexOf(ja);
            if (i != m_list.Count - 1) MoveJahresabschluss?.Invoke(ja, i);
        }

        public void Delete(Jahresabschluss ja)
        {
            if (!m_list.Remove(ja)) return;
            Relink();
            DeleteJahresabschluss?.Invoke(ja);
        }

        /// <summary>Removes all statements; bAll=false keeps the latest one.</summary>
        public void Clear(bool bAll)
        {
            if (bAll || m_list.Count == 0) m_list.Clear();
            else m_list.RemoveRange(0, m_list.Count - 1);
            Relink();
        }

        public Jahresabschluss letzter() { return m_list.Count == 0 ? null : m_list[m_list.Count - 1]; }
        public Jahresabschluss erster() { return m_list.Count == 0 ? null : m_list[0]; }
        public Jahresabschluss[] ToArray() { return m_list.ToArray(); }
        /// <summary>Position of the year with the same closing date as the given period (a Jahresabschluss); -1 if none.</summary>
        public int IndexByDate(Evdavik.Properties.PropertyProvider year) { var ja = year as Jahresabschluss; return ja == null ? -1 : m_list.FindIndex(x => x.enddate == ja.enddate); }

        /// <summary>Sorts by closing date and links each statement to its predecessor.</summary>
        protected void Relink()
        {
            m_list.Sort((a, b) => a.enddate.CompareTo(b.enddate));
            var vor = m_ist?.letzter();
            for (int i = 0; i < m_list.Count; i++)
                m_list[i].SetJAManager(this, i == 0 ? vor : m_list[i - 1], i == 0 && vor == null);
        }

        /// <summary>Knock-out note: text when the latest statement shows negative equity, else "".</summary>
        public string KO1()
        {
            var l = letzter();
            if (l == null || l.Template == null || !l.Template.HasTemplate("eigenkapital")) return "";
            return l["eigenkapital"] < 0 ? "Negatives Eigenkapital im Jahresabschluss " + l.bezeichnung : "";
        }

        /// <summary>Years between two statements (by closing date).</summary>
        public static double jahresabstand(Jahresabschluss a, Jahresabschluss b)
        {
            return (b.enddate - a.enddate).TotalDays / 365.25;
        }

        /// <summary>True when the statement has a writeable double position of this name.</summary>
        public static bool IsWriteableMember(PropertyProvider ja, string member)
        {
            var t = ja.Template?.GetTemplate(member);
            return t != null && t.Writeable;
        }

        /// <summary>Writes the value when the position exists and is writeable; returns whether it was written.</summary>
        public static bool WriteMemberIfPossible(PropertyProvider ja, string member, double value)
        {
            if (!IsWriteableMember(ja, member)) return false;
            ja[member] = value;
            return true;
        }

        /// <summary>Copies every double position the target can write from the source.</summary>
        public static void CopyWhatPossible(PropertyProvider source, PropertyProvider target)
        {
            foreach (var t in source.Template.GetTemplates())
                if (t.DataType == typeof(double) && IsWriteableMember(target, t.Name))
                    target[t.Name] = source[t.Name];
        }

        /// <summary>Copies every public double field or property of the source to the writable one of the same name of the target.</summary>
        public static void CopyWhatPossible(object source, object target)
        {
            const System.Reflection.BindingFlags pub = System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance;
            foreach (var m in source.GetType().GetMembers(pub))
            {
                object v;
                if (m is System.Reflection.FieldInfo sf && sf.FieldType == typeof(double)) v = sf.GetValue(source);
                else if (m is System.Reflection.PropertyInfo sp && sp.PropertyType == typeof(double) && sp.CanRead && sp.GetIndexParameters().Length == 0) v = sp.GetValue(source);
                else continue;
                var tf = target.GetType().GetField(m.Name, pub);
                if (tf != null && tf.FieldType == typeof(double) && !tf.IsInitOnly) { tf.SetValue(target, v); continue; }
                var tp = target.GetType().GetProperty(m.Name, pub);
                if (tp != null && tp.PropertyType == typeof(double) && tp.CanWrite) tp.SetValue(target, v);
            }
        }

        public IEnumerator<Jahresabschluss> GetEnumerator() { return m_list.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>
    /// User settings of the multi-year financial rating: weights of the current and up to four
    /// previous years, smoothing, delta correction and which rating parts are shown.
    /// </summary>
    public class GewichteFinanzrating : INotifyPropertyChanged
    {
        public static readonly Evdavik.SettingsKey<GewichteFinanzrating> DefaultSettingsName = new Evdavik.SettingsKey<GewichteFinanzrating>("GewichteFinanzrating");

        static GewichteFinanzrating s_default;
        /// <summary>The instance from the user settings, or defaults when none is registered.</summary>
        public static GewichteFinanzrating CurrentInstance
        {
            get
            {
                GewichteFinanzrating g = null;
                try { g = Evdavik.Services._CentralServices.Settings(Evdavik.Central.Instance)?.Get(DefaultSettingsName); } catch (Exception) { }
                return g ?? s_default ?? (s_default = new GewichteFinanzrating());
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
        void Set<T>(ref T field, T value, string name)
        {
            if (Equals(field, value)) return;
            field = value;
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        /// <summary>Weight of year i back (0 = the rated year).</summary>
        public double[] Jahr { get; set; } = { 1, 0, 0, 0, 0 };
        bool m_smooth = true, m_delta, m_disableRating, m_disablePerYear;
        public bool Smooth { get { return m_smooth; } set { Set(ref m_smooth, value, nameof(Smooth)); } }
        public bool WithDelta { get { return m_delta; } set { Set(ref m_delta, value, nameof(WithDelta)); } }
        public bool DisableRatingSection { get { return m_disableRating; } set { Set(ref m_disableRating, value, nameof(DisableRatingSection)); } }
        public bool DisablePerYear { get { return m_disablePerYear; } set { Set(ref m_disablePerYear, value, nameof(DisablePerYear)); } }
        /// <summary>Rating used for a cancelled simulation run.</summary>
        public double RatingOnCancel { get; set; } = double.NaN;

        /// <summary>Number of years up to the last one with a weight.</summary>
        public int IncludeYears()
        {
            int n = 0;
            for (int i = 0; i < Jahr.Length; i++) if (Jahr[i] > 0) n = i + 1;
            return n;
        }

        /// <summary>Sum of the weights of the first n years.</summary>
        public double sum(int n)
        {
            double s = 0;
            for (int i = 0; i < n && i < Jahr.Length; i++) s += Jahr[i];
            return s;
        }
    }
}
