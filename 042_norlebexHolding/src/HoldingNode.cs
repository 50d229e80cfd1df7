/*
 * Ties the holding to the document model. The extension registers the holding data member and a
 * computed alternative naming, and removes the same naming member from the UWert extension if
 * present. The naming numbers the subsidiaries first and the group last.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using norlebex.Risikofaktor;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Services;
using Evdavik.Sim;
using Evdavik.TimeSeries;

namespace norlebex.Holding
{
    internal class AlternativeNamingHolding : IComputedMember<IAlternativeLabel>, IAlternativeLabel
    {
        SafeWrap<HoldingData> m_data;
        IDocument m_doc;

        public IAlternativeLabel Compute()
        {
            return this;
        }

        public string NumberToName(int number, FormatGrading grading)
        {
            var tr = Central.Instance.Translator();
            // Example with files a/x.xml and b/y.xml: 0 gives x, 1 gives y, 2 gives Konzern and 3
            // gives 3.
            if (number < m_data.Content.affiliates.Count)
            {
                return Path.GetFileNameWithoutExtension(m_data.Content.affiliates[number].Filename);
            }
            if (number == m_data.Content.affiliates.Count)
            {
                return "Konzern";
            }
            return number.ToString();
        }

        public int DefaultCount
        {
            get
            {
                // One alternative per subsidiary, plus the group.
                return m_data.Content.affiliates.Count + 1;
            }
        }

        public void SetDocument(IDocument doc)
        {
            m_doc = doc;
            // Must run before any name is asked for, since the other members read m_data.
            m_data = new SafeWrap<HoldingData>(m_doc, "VC.Holding");
        }
    }

    public static class Hld
    {
        public static readonly SimContextMember<int> Affiliates = "Affiliates";
    }

    [ExtensionAttribute("Holding", "Holding")]
    public class HoldingExtension : Extension
    {
        public HoldingExtension()
        {
            AddSpecification(new MemberSpecification("VC.Holding", typeof(HoldingData), "Holding"));
            AddSpecification(new CachedComputedMemberSpecification<IAlternativeLabel, AlternativeNamingHolding>(AlternativeNamingDefault.AlternativeNamingMember));
        }

        public override void CheckInitialConfig()
        {
            base.CheckInitialConfig();
            var uwex = from e in DocTemplate.Extensions where e is UWert.UWExtension select e;
            // Does nothing when no UWert extension is configured.
            uwex.FirstOrDefault()?.RemoveSpecification((string)AlternativeNamingDefault.AlternativeNamingMember);
        }
    }

}
