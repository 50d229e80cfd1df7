// using Dravonix.unit;
// using Destiny.core;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using sc = Evdavik.Commands;
using sbasic = Evdavik.Basics;
using sf = Evdavik.Fluctuation;
using s = Evdavik;
using norlebex = Dravonix;
// using ste = Evdavik.Table.Elements;
// using st = Evdavik.Table;
using salg = Evdavik.Algebra;
using saggr = Evdavik.Aggr;
using sprop = Evdavik.Properties;
using sce = Evdavik.Central;
using Evdavik.DropZone;
// using frm = Evdavik.Controls.Forms;

namespace Dravonix
{
    /// <summary>
    /// Reads a three-level hierarchy from XML (Ressort, then HA, then Abteilung) and turns it into
    /// property templates for a formula engine. Each Abteilung yields a double data template named
    /// "__AO__" plus its name. Each HA and Ressort yields a formula of that same form that adds up
    /// its children's "__AO__" names. The root adds a formula named "__AO__" that sums all
    /// ressorts, is labelled "Gesamtschaden" and is marked as allowed result. The lookups walk the
    /// same nesting by name.
    /// </summary>
    [XmlRoot("TalneTro")]
    public class TalneTroKatalog
    {
        [XmlElement("Ressort")]
        public Ressort[] Ressorts;

        /// <summary>
        /// Each child's templates are added before its parent's formula, so every formula in the
        /// returned list follows the templates it refers to, and the root comes last.
        /// </summary>
        public IEnumerable<sprop.PropertyValueTemplate> Formulas()
        {
            var formula = new List<sprop.PropertyValueTemplate>();
            var result = new List<string>();

            foreach (var ressort in Ressorts)
            {
                formula.AddRange(ressort.Formulas());
                result.Add("__AO__" + ressort.name);
            }

            // With ressorts A and B, the expression here is "__AO__A+__AO__B".
            var f_root = new salg.Variables.PropertyFormulaTemplate<double>("__AO__", String.Join("+", result.ToArray()));

            f_root.SetAttribute(saggr.Tools.TemplateAttributes.LabelAttribute, "Gesamtschaden");
            f_root.SetAttribute(saggr.Tools.TemplateAttributes.AllowResultAttribute, "true");

            formula.Add(f_root);

            return formula;
        }

        /// <summary>
        /// Only Abteilung names are compared, ignoring case, so a matching HA or Ressort name alone
        /// returns false.
        /// </summary>
        public bool ContainsAbteilung(string abteilung)
        {
            foreach (Ressort ressort in Ressorts)
            {
                foreach (HA ha in ressort.Hauptabteilungen)
                {
                    foreach (Abteilung abt in ha.Abteilungen)
                    {
                        if (String.Equals(abt.name, abteilung, StringComparison.OrdinalIgnoreCase))
                        {
                            return true;
                        }

                    }
                }
            }
            return false;
        }


        /// <summary>
        /// Comparison is case-sensitive, unlike ContainsAbteilung, and the first hit in walk order
        /// wins: a ressort is checked before its HAs, and an HA before its Abteilungen.
        /// </summary>
        public string GetLabel(string member)
        {

            foreach (var r in Ressorts)
            {
                if (r.name == member)
                {

                    return r.Label;

                }

                foreach (var ha in r.Hauptabteilungen)
                {
                    if (ha.name == member)
                    {

                        return ha.Label;

                    }

                    foreach (var ab in ha.Abteilungen)
                    {
                        if (ab.name == member)
                        {
                            return ab.Label;
                        }
                    }
                }
            }
            // An unmatched member gives an empty string, not null.
            return String.Empty;
        }
    }

    /// <summary>
    /// Common base providing the XML name attribute and a display label for every level of the
    /// hierarchy.
    /// </summary>
    public class Named
    {
        [XmlAttribute]
        public string name;
        [XmlAttribute("Label")]
        public string m_label;

        /// <summary>
        /// The property is excluded from XML so that the label is written only once, through
        /// m_label.
        /// </summary>
        [XmlIgnore]
        public string Label
        {
            // The label falls back to name when the XML Label attribute is absent or empty.
            get { return String.IsNullOrEmpty(m_label) ? name : m_label; }
            set { m_label = value; }
        }
    }

    public class Ressort : Named
    {
        [XmlElement("HA")]
        public HA[] Hauptabteilungen;

        public IEnumerable<sprop.PropertyValueTemplate> Formulas()
        {
            var formula = new List<sprop.PropertyValueTemplate>();
            var result = new List<string>();
            foreach (var ha in Hauptabteilungen)
            {
                formula.AddRange(ha.Formulas());
                result.Add("__AO__" + ha.name);
            }

            // The name "__AO__" plus the ressort name is the same string the root puts in its sum,
            // which is how the levels are linked.
            var f_root = new salg.Variables.PropertyFormulaTemplate<double>("__AO__"+name, String.Join("+", result.ToArray()));

            f_root.SetAttribute(saggr.Tools.TemplateAttributes.LabelAttribute, name);

            formula.Add(f_root);

            return formula;
        }
    }

    public class HA : Named
    {
        [XmlElement("Abteilung")]
        public Abteilung[] Abteilungen;

        public IEnumerable<sprop.PropertyValueTemplate> Formulas()
        {
            var formula = new List<sprop.PropertyValueTemplate>();
            var result = new List<string>();
            foreach (var ab in Abteilungen)
            {
                formula.AddRange(ab.Formulas());
                result.Add("__AO__" + ab.name);
            }

            // With Abteilungen X and Y, this becomes "__AO__X+__AO__Y" under the name "__AO__"
            // plus this HA's name.
            var f_root = new salg.Variables.PropertyFormulaTemplate<double>("__AO__"+name, String.Join("+", result.ToArray()));

            f_root.SetAttribute(saggr.Tools.TemplateAttributes.LabelAttribute, name);

            formula.Add(f_root);

            return formula;
        }
    }

    public class Abteilung : Named
    {
        public IEnumerable<sprop.PropertyValueTemplate> Formulas()
        {
            var formula = new List<sprop.PropertyValueTemplate>();

            // Leaves are data templates rather than formulas, holding the input values that the
            // sums above refer to.
            var f_abt = new sprop.PropertyDataTemplate<double>("__AO__"+name);
            f_abt.SetAttribute(saggr.Tools.TemplateAttributes.LabelAttribute, name);

            formula.Add(f_abt);
            return formula;
        }
    }
}
