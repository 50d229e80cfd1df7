using System.Collections.Generic;
using System.Linq;
using Evdavik.Framework.Simulation;

namespace Evdavik.Aggr
{
	public static partial class PositionList
	{
	/// <summary>Tags of DisplayPosition.SetAttribute.</summary>
	public static class PositionTags
	{
		public const string IgnoreAttribute = "Ignore";
	}

	/// <summary>A node of the suggested tree of result positions.</summary>
	public class DisplayPosition : IDisplayPosition
	{
		private readonly List<IDisplayPosition> m_children = new List<IDisplayPosition>();

		public DisplayPosition(string name, string label) { Name = name; Label = label; }

		public string Name { get; }
		public string Label { get; }
		public bool Ignore { get; set; }
		public IEnumerable<DisplayPosition> Children => m_children.OfType<DisplayPosition>();
		IEnumerable<IDisplayPosition> IDisplayPosition.Children => m_children;

		public void AddChildren(params IDisplayPosition[] children) => m_children.AddRange(children);
		// pruning of the tree and tags
		public void RemoveChildren(params IDisplayPosition[] children) { foreach (var c in children) m_children.Remove(c); }
		/// <summary>Tags the node; PositionTags.IgnoreAttribute marks a group node without its own result.</summary>
		public void SetAttribute(string tag) { if (tag == PositionTags.IgnoreAttribute) Ignore = true; }
	}
}
}
