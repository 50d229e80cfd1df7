/*
 * Declares a report node whose switches pick a report section, a year selection and optional
 * benchmark/delta and measures columns, all passed into a key-figure report.
 */
using Evdavik.Nodes;
using Evdavik.Render;
using teldarel.data;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.uprofil
{
	[NodeAttribute("KennzahlenReport", "KennzahlenReport")]
	public class KennzahlenNode : ReportNode
	{
		[NodeSwitch("ReportSection in JA.XML")]
		public string Definition { get; set; }
		[NodeSwitch("Jahresauswahl")]
		public Jahresauswahl jw { get; set; }
		[NodeSwitch("Mit Benchmark und Delta")]
		public bool Wbad { get; set; }
		[NodeSwitch("Mit Massnahmen und Erwartungswerten")]
		public bool MitMassnahmen { get; set; }

		/// <summary>
		/// Builds a new report on each call from the current switch values, so a changed switch
		/// shows up on the next render.
		/// </summary>
		public override Report GetReport(ParagraphCreationArguments args) => new Report(new KennzahlenReport(Definition, Wbad, MitMassnahmen, jw));
	}
}
