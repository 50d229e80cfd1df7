using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.Properties;

namespace teldarel.data
{
    /// <summary>
    /// Configuration of the annual statements: reports (GuV, Bilanz, ...), position definitions
    /// per template kind, input forms, charts and the fluctuation definitions. The nested types
    /// are its XML parts.
    /// </summary>
    public class JAConfig
    {
        [XmlElement("Report")] public TableReportInfo[] ReportList { get; set; } = new TableReportInfo[0];
        [XmlElement("Daten")] public DataSection[] DatenList { get; set; } = new DataSection[0];
        [XmlElement("Input")] public InputForm[] InputList { get; set; } = new InputForm[0];
        [XmlElement("Chart")] public MemberGroup[] Charts { get; set; } = new MemberGroup[0];
        [XmlElement("Topkennzahlen")] public MemberGroup[] Topkennzahlen { get; set; } = new MemberGroup[0];
        /// <summary>Result positions of a simulation and which statistics to show for each.</summary>
        [XmlElement("Results")] public ResultGroup[] Results { get; set; } = new ResultGroup[0];
        public WirkungsDefinition Wirkungsdefinition { get; set; } = new WirkungsDefinition();

        [XmlIgnore] public Lookup<TableReportInfo> Reports { get { return new Lookup<TableReportInfo>(ReportList, r => r.name); } }
        [XmlIgnore] public Lookup<DataSection> Daten { get { return new Lookup<DataSection>(DatenList, r => r.name); } }
        [XmlIgnore] public Lookup<InputForm> Input { get { return new Lookup<InputForm>(InputList, r => r.name); } }

        /// <summary>Read access by name (case-insensitive); null for unknown names.</summary>
        public struct Lookup<T> where T : class
        {
            readonly T[] items; readonly Func<T, string> key;
            public Lookup(T[] items, Func<T, string> key) { this.items = items; this.key = key; }
            public T this[string name] { get { var k = key; return items?.FirstOrDefault(i => string.Equals(k(i), name, StringComparison.OrdinalIgnoreCase)); } }
            public bool ContainsKey(string name) { return this[name] != null; }
            public bool TryGetValue(string name, out T value) { value = this[name]; return value != null; }
        }

        /// <summary>One line of a statement report (GuV, Bilanz, ...): content1 names the position; Childs are the lines below it.</summary>
        [XmlType("JAReportLine")]
        public class ReportLine : Evdavik.Boxes.ReportLine
        {
            public ReportLine() { }
            public ReportLine(flags f) { m_flags = f; }
            public ReportLine(string member, string format) { formatcontent1 = member; formatstring = format; }
            public ReportLine(string member, string format, bool keeptogether) : this(member, format) { this.keeptogether = keeptogether; }
            public ReportLine(string member, string format, bool keeptogether, string style) : this(member, format, keeptogether) { this.style = style; }

            [XmlElement("ReportLine")]
            public ReportLine[] Childs { get; set; }

            /// <summary>Not shown in the report.</summary>
            [XmlAttribute] public bool hidden { get; set; }

            /// <summary>This line and all lines below it, depth first.</summary>
            [XmlIgnore] public ReportLine[] FlatChilds { get { return AllLines().ToArray(); } }

            /// <summary>This line followed by all lines below it, depth first.</summary>
            public IEnumerable<ReportLine> AllLines()
            {
                yield return this;
                if (Childs != null)
                    foreach (var c in Childs)
                        foreach (var l in c.AllLines())
                            yield return l;
            }
        }

        /// <summary>A named report: its top-level lines.</summary>
        [XmlType("JATableReportInfo")]
        public class TableReportInfo : Evdavik.Boxes.ReportInfo
        {
            readonly List<ReportLine> m_lines = new List<ReportLine>();
            [XmlAttribute] public string name;
            public System.Drawing.Printing.Margins innerpadding;
            public void AddLine(ReportLine kl) { m_lines.Add(kl); }

            [XmlElement("ReportLine")]
            public ReportLine[] lines { get { return m_lines.ToArray(); } set { m_lines.Clear(); if (value != null) m_lines.AddRange(value); } }

            /// <summary>All lines including the nested ones, in report order.</summary>
            [XmlIgnore]
            public ReportLine[] AllLines { get { return m_lines.SelectMany(l => l.AllLines()).ToArray(); } }
        }

        /// <summary>An input position of a statement form (name, label format, bounds).</summary>
        public class InputLine
        {
            [XmlAttribute] public string membername;
            [XmlAttribute] public string label;
            [XmlAttribute] public bool allownegative;
            [XmlAttribute("min")] public string _MinValue;
            [XmlAttribute("max")] public string _MaxValue;
            /// <summary>Second position of the line (e.g. the extra input of a plan line) and its label.</summary>
            [XmlAttribute] public string member2;
            [XmlAttribute] public string label2;
            [XmlAttribute] public string controlname;
            [XmlAttribute] public bool labelonly, separator, disabled, bold, withquote, hidden;

            static double? Parse(string v) => double.TryParse(v, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out double d) ? d : (double?)null;
            /// <summary>Input bounds (null: none).</summary>
            [XmlIgnore] public double? MinValue => Parse(_MinValue);
            [XmlIgnore] public double? MaxValue => Parse(_MaxValue);
        }

        /// <summary>A position definition of the statement template: name, formula and free attributes.</summary>
        public class JAData
        {
            [XmlAttribute] public string name;
            [XmlAttribute] public string formula;
            [XmlAttribute] public string label;
            /// <summary>Value of the position in a new statement (as 008 TemplateConfig's JAData), else 0.</summary>
            [XmlAttribute] public string DefaultValue;
            [XmlAnyAttribute] public XmlAttribute[] attributes;

            /// <summary>Value of a free attribute, null when missing.</summary>
            public string attribute(string key)
            {
                return attributes?.FirstOrDefault(a => string.Equals(a.Name, key, StringComparison.OrdinalIgnoreCase))?.Value;
            }

            [XmlIgnore] public string NativeLabel { get { return string.IsNullOrEmpty(label) ? name : label; } }

            /// <summary>Copies label and free attributes onto a template of this position.</summary>
            public void ToTemplate(PropertyValueTemplate template)
            {
                if (!string.IsNullOrEmpty(label)) template.SetAttribute(new Evdavik.Algebra.Attributes.AttrID<Prop, string>("label"), label);
                if (DefaultValue != null) template.DefaultValue = DefaultValue;
                if (attributes != null)
                    foreach (var a in attributes)
                    {
                        // flags (e.g. Add="true": the position takes additions, read as bool by the compiler) are booleans, everything else text
                        if (bool.TryParse(a.Value, out bool flag))
                            template.SetAttribute(new Evdavik.Algebra.Attributes.AttrID<Prop, bool>(a.Name), flag);
                        else
                            template.SetAttribute(new Evdavik.Algebra.Attributes.AttrID<Prop, string>(a.Name), a.Value);
                    }
            }
        }

        /// <summary>The position definitions of one template kind (Basis, Ist, Plan, Sim).</summary>
        public class DataSection
        {
            [XmlAttribute] public string name;
            [XmlElement("Data")] public JAData[] data = new JAData[0];
            public JAData this[string member] { get { return data?.FirstOrDefault(d => string.Equals(d.name, member, StringComparison.OrdinalIgnoreCase)); } }
        }

        /// <summary>An input section of a form: its title and input lines.</summary>
        public class InputSection
        {
            [XmlAttribute] public string name;
            [XmlAttribute] public string langde;
            [XmlElement("Line")] public InputLine[] lines = new InputLine[0];
        }

        /// <summary>An input form (Ist, Plan, Parameter, ...) made of sections.</summary>
        public class InputForm
        {
            [XmlAttribute] public string name;
            [XmlElement("Section")] public InputSection[] InputSections = new InputSection[0];
            public InputSection FindSection(string section) { return InputSections?.FirstOrDefault(x => string.Equals(x.name, section, StringComparison.OrdinalIgnoreCase)); }
        }

        /// <summary>A statement position shown in a chart or key-figure list.</summary>
        public class Member
        {
            [XmlAttribute] public string position;
        }

        /// <summary>A result position of the simulation and the statistics shown for it.</summary>
        public class ResultMember
        {
            [XmlAttribute] public string position;
            [XmlAttribute] public bool Mean, Quantil, Verteilung, Schiefe, MWGrafik, QGrafik;
        }

        /// <summary>A named list of result positions.</summary>
        public class ResultGroup
        {
            [XmlAttribute] public string name;
            [XmlElement("Member")] public List<ResultMember> members = new List<ResultMember>();
        }

        /// <summary>A named list of positions (chart, key figures).</summary>
        public class MemberGroup
        {
            [XmlAttribute] public string name;
            [XmlElement("Member")] public List<Member> members = new List<Member>();
        }
    }
}

namespace teldarel.data
{
    /// <summary>A catalogue definition with an ID name and a label.</summary>
    public class BaseDefinition<T>
    {
        [XmlIgnore] public StringID<T> name { get; set; }
        [XmlAttribute("name")] public string NameText { get { return name?.Name; } set { name = value == null ? null : StringID<T>.Create(value); } }
        [XmlAttribute] public string Label { get; set; }
        [XmlIgnore] public string CurrentLabel { get { return string.IsNullOrEmpty(Label) ? name?.Name : Label; } }
        public override string ToString() { return CurrentLabel; }
    }

    /// <summary>A statement position a fluctuation acts on.</summary>
    public class WirkungsPosition : IPosition
    {
        [XmlAttribute] public string Position { get; set; }
        [XmlAttribute] public double Faktor { get; set; } = 1;
        string IPosition.Name { get { return Position; } }
        [XmlIgnore] public IDType<Prop> ID { get { return Position; } set { Position = value.Name; } }
    }

    /// <summary>A planning fluctuation (Schwankung) and the positions it acts on.</summary>
    public class SchwankungsDefinition : BaseDefinition<norlebex.Jitter.Fluct>
    {
        [XmlAttribute] public bool Normal { get; set; }
        [XmlAttribute] public bool Dreieck { get; set; }
        [XmlAttribute] public bool BelowZero { get; set; }
        /// <summary>Not offered for input.</summary>
        [XmlAttribute] public bool Hidden { get; set; }
        /// <summary>The distribution parts that can be entered for it.</summary>
        [XmlIgnore] public norlebex.Risiken.PUParts Parts { get { return (Normal ? norlebex.Risiken.PUParts.Normal : 0) | (Dreieck ? norlebex.Risiken.PUParts.Dreieck : 0); } }
        [XmlElement("Wirkung")] public WirkungsPosition[] wirkungen { get; set; } = new WirkungsPosition[0];
    }

    public class VarAnteil { }

    /// <summary>A variable share (variabler Anteil) of a position.</summary>
    public class VarAnteilMengeDefinition : BaseDefinition<VarAnteil> { }

    /// <summary>The variable shares that belong to one fluctuation.</summary>
    public class VarAnteilShare
    {
        [XmlIgnore] public IDType<norlebex.Jitter.Fluct> ShareOf { get; set; }
        [XmlAttribute("ShareOf")] public string ShareOfText { get { return ShareOf.Name; } set { ShareOf = value; } }
        [XmlElement("VarAnteil")] public VarAnteilMengeDefinition[] varanteile { get; set; } = new VarAnteilMengeDefinition[0];
    }

    /// <summary>Which fluctuations exist and which variable shares they carry.</summary>
    public class WirkungsDefinition
    {
        [XmlElement("Schwankung")] public SchwankungsDefinition[] schwankungen { get; set; } = new SchwankungsDefinition[0];
        [XmlElement("Share")] public VarAnteilShare[] Shares { get; set; } = new VarAnteilShare[0];
    }
}

namespace teldarel.MJPlanung
{
    /// <summary>The annual-statement configuration as catalogue element "JAConfig".</summary>
    [XmlRoot("JAConfig"), XmlType("MJPlanungJAConfig")]
    public class JAConfig : teldarel.data.JAConfig
    {
        public static readonly Key<Cat, JAConfig> katalogkey = new Key<Cat, JAConfig>("JAConfig");

        static JAConfig s_instance;
        /// <summary>The configuration of the catalogue; an empty one when none is loaded.</summary>
        public static JAConfig Instance
        {
            get
            {
                JAConfig c = null;
                try { c = Evdavik.Services._CentralServices.Catalog(Central.Instance)?.Get(katalogkey); } catch (Exception) { }
                return c ?? s_instance ?? (s_instance = new JAConfigN());
            }
            set { s_instance = value; }
        }
    }

    [XmlRoot("JAConfig"), XmlType("JAConfigN")]
    public class JAConfigN : JAConfig { }
}

namespace Evdavik.Services
{
    public static partial class _AggrServicesExtension
    {
        /// <summary>The annual-statement configuration of the catalogue.</summary>
        public static teldarel.MJPlanung.JAConfig JAConfig(this IReadOnlyCatalog catalog)
        {
            return catalog?.Get(teldarel.MJPlanung.JAConfig.katalogkey) ?? teldarel.MJPlanung.JAConfig.Instance;
        }
    }
}
