/*
 * Builds a readable label for one numbered alternative. Each style definition, taken in Rank
 * order, supplies a label fragment, and the non-empty fragments are joined with commas. A plain
 * style gives OnLabel or OffLabel depending on whether the alternative lists its ID. The
 * aggregation style names a periodicity instead, and gives nothing when all alternatives share the
 * same periodicity.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Evdavik.Sim
{
    public class AlternativeStyleDefinition
    {
        [XmlAttribute]
        public string ID { get; set; }

        [XmlAttribute]
        public string OnLabel { get; set; }

        [XmlAttribute]
        public string OffLabel { get; set; }

        [XmlAttribute]
        public float Rank { get; set; }

        /// <summary>
        /// The base ignores defs and current. Overrides receive them so they can compare the
        /// current alternative against all the others.
        /// </summary>
        public virtual string GetLabel(bool styleIsPresent, AlternativeDefinitions defs, AlternativeDefinition current)
        {
            if (!styleIsPresent)
                return OffLabel;
            return OnLabel;
        }
    }

    public class AggregationStyleDefinition : AlternativeStyleDefinition
    {
        public AggregationStyleDefinition()
        {
            ID = "PeriodAggregation";
        }

        public override string GetLabel(bool styleIsPresent, AlternativeDefinitions defs, AlternativeDefinition current)
        {
            // The maximum starts at 0 months and the minimum at int.MaxValue, so the first
            // definition scanned sets both.
            Framework.Snapshot.MonthlyTimeSpan maxPeriodicity = new Framework.Snapshot.MonthlyTimeSpan(0);
            Framework.Snapshot.MonthlyTimeSpan minPeriodicity = new Framework.Snapshot.MonthlyTimeSpan(int.MaxValue);
            foreach (var d in defs.Definitions)
            {
                if (maxPeriodicity < d.Periodicity)
                    maxPeriodicity = d.Periodicity;

                if (minPeriodicity > d.Periodicity)
                    minPeriodicity = d.Periodicity;
            }

            // Returning an empty string lets the caller's IsNullOrEmpty filter drop this fragment
            // when the periodicity cannot tell alternatives apart.
            if (minPeriodicity.Equals(maxPeriodicity))
                return string.Empty;

            // With definitions of 1 and 3 months, a present style on a 3-month alternative yields
            // "quarterly". An absent style falls back to the minimum and yields "monthly". A
            // 5-month periodicity falls through to "5-monthly".
            var periodicity = styleIsPresent ? current.Periodicity : minPeriodicity;
            var months = periodicity.Months;
            return months switch
            {
                0 => "<unknown-monthly>",
                1 => "monthly",
                2 => "bimonthly",
                3 => "quarterly",
                6 => "halfyearly",
                12 => "yearly",
                _ => $"{periodicity.Months}-monthly",
            };

        }
    }
    public class AlternativeDefinition
    {
        [XmlAttribute]
        public int Nr { get; set; }
        [XmlAttribute]
        public string Label { get; set; }
        [XmlElement]
        public string[] Styles { get; set; }
        [XmlElement]
        public Framework.Snapshot.MonthlyTimeSpan Periodicity { get; set; }
    }

    public class AlternativeDefinitions
    {
        [XmlElement("Alternative")]
        public AlternativeDefinition[] Definitions { get; set; }

        [XmlIgnore]
        public AlternativeStyleDefinition[] StyleDefinitions { get; set; }

        public string GetLabel(int nr)
        {
            // An unknown nr leaves current null and the style set empty, so every style is asked
            // for its absent label. Style IDs match ignoring case.
            var current = Definitions.FirstOrDefault(x => x.Nr == nr);
            var currentStyles = new HashSet<string>(current?.Styles ?? Array.Empty<string>(), StringComparer.OrdinalIgnoreCase);

            var list = StyleDefinitions.OrderBy(x => x.Rank).Select(def => def.GetLabel(currentStyles.Contains(def.ID), this, current)).Where(x => !string.IsNullOrEmpty(x));
            var s = string.Join(", ", list);
            // If every fragment is empty, or there are no style definitions, the fixed error text
            // is returned instead of an empty label.
            if (string.IsNullOrEmpty(s))
                return "<unknown, error>";
            return s;
        }
    }
}
