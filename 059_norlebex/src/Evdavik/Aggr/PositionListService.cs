using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Documents;

namespace Evdavik.Aggr
{
	public static partial class PositionList
	{
		/// <summary>
		/// Arranges a flat list of positions as the statement reports of the JAConfig show them
		/// (GuV, Bilanz, ...): a report line's sub-lines become the children of its position. Lines
		/// naming no listed position pass their sub-lines up; positions no report names follow at
		/// the end. Each position appears once, at its first report line.
		/// </summary>
		public class PositionListService
		{
			readonly IReadonlyDoc m_doc;

			public PositionListService(IReadonlyDoc doc) { m_doc = doc; }

			public List<DisplayPosition> CreateHiearchyFromReport(IEnumerable<DisplayPosition> positions)
			{
				var byName = new Dictionary<string, DisplayPosition>(StringComparer.InvariantCultureIgnoreCase);
				foreach (var p in positions)
					if (!byName.ContainsKey(p.Name)) byName.Add(p.Name, p);
				var used = new HashSet<string>(StringComparer.InvariantCultureIgnoreCase);
				var result = new List<DisplayPosition>();
				var reports = teldarel.MJPlanung.JAConfig.Instance?.ReportList ?? new teldarel.data.JAConfig.TableReportInfo[0];
				foreach (var report in reports)
					result.AddRange(Arrange(report.lines, byName, used));
				result.AddRange(byName.Values.Where(p => !used.Contains(p.Name)));
				return result;
			}

			static IEnumerable<DisplayPosition> Arrange(IEnumerable<teldarel.data.JAConfig.ReportLine> lines, Dictionary<string, DisplayPosition> byName, HashSet<string> used)
			{
				var list = new List<DisplayPosition>();
				foreach (var line in lines ?? Enumerable.Empty<teldarel.data.JAConfig.ReportLine>())
				{
					var children = Arrange(line.Childs, byName, used);
					if (line.formatcontent1 != null && byName.TryGetValue(line.formatcontent1, out var p) && used.Add(p.Name))
					{
						var node = new DisplayPosition(p.Name, p.Label);
						node.AddChildren(children.ToArray());
						list.Add(node);
					}
					else
						list.AddRange(children);
				}
				return list;
			}
		}
	}
}
