/*
 * Deserialized root holding size groups of Branchenkennzahl entries plus index-to-name titles.
 * Deserialization runs no validation, so check() must be called afterwards. It gives each entry a
 * PropertyTemplate built from that entry's double fields, copying format and label from the global
 * template wherever a template of the same name exists. title() and groesse() look entries up by
 * their index attribute and return an empty string or null for negative or unknown indexes.
 */
using System.Linq;
using System.Xml.Serialization;

using Evdavik.Aggr.Tools;
using Evdavik.Properties;

namespace teldarel.data
{
    [XmlRoot("Branchenkennzahlen")]
    public class Branchenkennzahlen
    {
        [XmlElement("branchengroesse")]
        public Branchengroesse[] groessen;

        [XmlElement("titel")]
        public Branchentitel[] titels;

        /// <summary>
        /// Properties werden durch XML-Serialisierung erstellt und haben keine Validation.
        /// durch Hinzufuegen der alten Validation wird die Konsistenz der Kennzahlen sichergestellt
        /// </summary>
        public void check()
        {
            // Any link of this chain may be null; the templates are then initialized without
            // copied format or label.
            var template = Evdavik.Services._GlobalTemplates.GlobalTemplates(Evdavik.Central.Instance)?.isttemplate?.SourceTemplate;

            foreach (Branchengroesse g in groessen)
            {
                foreach (Branchenkennzahl b in g.branchen)
                {
                    var pt = new PropertyTemplate(null);
                    pt.AddValues(b.TemplatesFromXML(typeof(double)));
                    foreach (PropertyValueTemplate v in pt.GetTemplates())
                    {
                        if (template != null)
                        {
                            PropertyValueTemplate vv = template.GetTemplate(v.Name);
                            if (vv != null)
                            {
                                v.SetAttribute(TemplateAttributes.FormatAttribute, vv.GetAttribute<string>(TemplateAttributes.FormatAttribute));
                                v.SetAttribute(TemplateAttributes.LabelAttribute, vv.GetAttribute<string>(TemplateAttributes.LabelAttribute));
                            }
                        }
                    }
                    // Initialize runs after the attributes are copied, and only the finished
                    // template is assigned to the entry.
                    pt.Initialize();
                    b.Template = pt;
                }
            }
        }

        public string title(int branchenindex)
        {
            if (branchenindex < 0)
            {
                return string.Empty;
            }
            var branche =
            titels.FirstOrDefault(t => t.index == branchenindex);
            if (null != branche)
            {
                return branche.name;
            }
            return string.Empty;
        }

        public Branchengroesse groesse(int index)
        {
            if (index < 0)
            {
                return null;
            }
            // If several groups share an index, the first one wins.
            return groessen.FirstOrDefault(b => b.index == index);
        }
    }
}
