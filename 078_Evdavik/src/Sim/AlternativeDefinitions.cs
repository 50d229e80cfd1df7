/*
 * Builds a readable label for a numbered alternative from ranked style definitions.
 * AlternativeDefinitions.GetLabel finds the alternative by Nr and collects its style IDs
 * case-insensitively. It then asks each style definition, in Rank order, for a label based on
 * whether its ID is present, and joins the non-empty labels with commas. The aggregation style
 * builds its label from periodicity, and returns nothing when all alternatives share one
 * periodicity.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using System.Xml.Serialization;
using Evdavik.Framework.Snapshot;

namespace Evdavik.Sim
{
	[Serializable]
	public class AlternativeStyleDefinition
	{
		public string ID{ get; set; }
		public string OnLabel{ get; set; }
		public string OffLabel{ get; set; }

		public float Rank{ get; set; }

		public virtual string GetLabel(bool styleIsPresent, AlternativeDefinitions defs, AlternativeDefinition current)
		{
			if (!styleIsPresent)
			{
				return OffLabel;
			}
			return OnLabel;
		}
	}

	[Serializable]
	public class AggregationStyleDefinition : AlternativeStyleDefinition
	{
		public AggregationStyleDefinition()
		{
			ID         = "PeriodAggregation";
		}

		public override string GetLabel(bool styleIsPresent, AlternativeDefinitions defs, AlternativeDefinition current)
		{
			// The start values 0 and Int32.MaxValue are chosen so that the first real periodicity
			// replaces both extremes.
			MonthlyTimeSpan largest = new MonthlyTimeSpan(0);
			MonthlyTimeSpan smallest = new MonthlyTimeSpan(Int32.MaxValue);
			foreach (var d in defs.Definitions)
			{
				if (d.Periodicity > largest)
				{
					largest = d.Periodicity;
				}
				if (d.Periodicity < smallest)
				{
					smallest = d.Periodicity;
				}

			}

			// When every alternative has the same periodicity, for example all 12 months, no
			// aggregation text is needed; GetLabel drops the empty string.
			if (smallest.Equals(largest))
			{
				return string.Empty;
			}
			MonthlyTimeSpan thistimespan;
			// An alternative carrying the style shows its own periodicity; otherwise the shortest
			// one is used. For example, with definitions of 1 and 12 months, an alternative
			// without the style gets "monthly".
			if (styleIsPresent)
			{
				thistimespan = current.Periodicity;
			}
			else
			{
				thistimespan = smallest;
			}
			var months = thistimespan.Months;
			switch (months)
			{
				case 0:
					return "<unknown-monthly>";
				case 1:
					return "monthly";
				case 2:
					return "bimonthly";
				case 3:
					return "quarterly";
				case 6:
					return "halfyearly";
				case 12:
					return "yearly";
				default:
					// Any other count is written out as a number, for example 4 gives "4-monthly".
					return string.Format("{0}-monthly", thistimespan.Months);
			}
		}
	}

	[Serializable]
	public class AlternativeDefinition
	{
		/// <summary>
		/// Numeric identifier
		/// </summary>
		[XmlAttribute]
		public int Nr
		{
			get;
			set;
		}

		[XmlAttribute]
		public string Label
		{
			get;
			set;
		}

		public string[] Styles
		{
			get;
			set;
		}

		[XmlElement]
		public MonthlyTimeSpan Periodicity
		{
			get;
			set;
		}
	}

	[Serializable]
	public class AlternativeDefinitions
	{
		[XmlElement("Alternative")]
		public AlternativeDefinition[] Definitions
		{
			get;
			set;
		}

		/// <summary>
		/// This property is not read from or written to XML, so it must be assigned before GetLabel
		/// is called.
		/// </summary>
		[XmlIgnore]
		public AlternativeStyleDefinition[] StyleDefinitions
		{
			get;
			set;
		}

		public string GetLabel(int nr)
		{
			// current is null when no definition has this Nr; its style set is then empty, so
			// every style reports its off label.
			var current    = Definitions.FirstOrDefault(x => x.Nr == nr);
			var currentstyles = new HashSet<string>((current?.Styles ?? Array.Empty<string>()), StringComparer.OrdinalIgnoreCase);
			var labels = from def in StyleDefinitions
				orderby def.Rank
				select def.GetLabel(currentstyles.Contains(def.ID), this, current);
			// Empty labels are dropped before joining; if none remain, a fixed error text is
			// returned instead.
			var res = string.Join(", ", labels.Where(x=>!string.IsNullOrEmpty(x)));
			if (string.IsNullOrEmpty(res))
			{
				return "<unknown, error>";
			}
			return res;
		}
	}
}
