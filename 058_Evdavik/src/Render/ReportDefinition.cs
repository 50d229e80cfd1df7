/*
 * Describes a report for XML serialization as a list of section definitions, written as repeated
 * Section elements. CreateReport turns each definition into a section, in list order, using the
 * same creation arguments, and adds them to a new report.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Evdavik.Render
{
    public class ReportDefinition
    {
        private readonly List<SectionDefinition> m_sections;
        [XmlElement("Section")]
        public SectionDefinition[] SectionDefinition
        {
            get
            {
                return m_sections.ToArray();
            }
            // Assigning the array replaces any existing definitions rather than adding to them.
            set
            {
                m_sections.Clear();
                m_sections.AddRange(value);
            }
        }

        public ReportDefinition()
        {
            m_sections = new List<SectionDefinition>();
        }

        public void Add(SectionDefinition sd)
        {
            m_sections.Add(sd);
        }

        public Report CreateReport(ParagraphCreationArguments args)
        {
            var r = new Report();
            foreach (var sd in m_sections) r.Add(sd.CreateSection(args));
            return r;
        }
    }
}
