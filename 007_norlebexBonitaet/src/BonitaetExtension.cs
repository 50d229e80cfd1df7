/*
 * Registers two document members, the Bonitaet data and the SuP data, each with a default
 * specification built around a merger. The SuP merger is also given the Bonitaet member's name.
 * Nodes and renderers reach both data sets through these static members.
 */
using Evdavik;
using Evdavik.Documents;
using Evdavik.Nodes;
using Evdavik.Infrastructure.Attributes;
using System.Windows.Forms;

namespace norlebex.Bonitaet
{
    [Extension("Bonitaet", "Bonitätsmanagement")]
    public class BonitaetExtension : Extension
    {

        public BonitaetExtension()
        {
            this.m_DisplayName = "Bonitätsmanagement";
            // The static members below are set from their strings before any instance constructor
            // runs, so they can be used here.
            AddSpecification(Bonitaet.DefaultSpecification(new DefaultOverwriteMerger(Bonitaet, "Bonität")));
            AddSpecification( SuP.DefaultSpecification(new DefaultOverwriteMerger(SuP, "Risikoprofil",Bonitaet.Name)));
        }
        public static DocMbr<BonitaetData> Bonitaet = "Bonitaet";
        public static DocMbr<SuPData> SuP = "SuP";
    }
}
