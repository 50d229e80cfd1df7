using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;

namespace norlebex.uprofil
{
	/// <summary>
	/// Annual statements for a report: one series of years (e.g. the actual statements) with the
	/// series compared to it as children (e.g. one plan version each). An item may name the item
	/// it is compared with.
	/// </summary>
	public class JTree
	{
		public class Item
		{
			public PropertyProvider Year;
			/// <summary>Position in the whole tree: the series' own years first, then the children's.</summary>
			public int index;
			public Item CompareTo;
		}

		public readonly string Name;
		public readonly int Index;
		public Item[] Items { get; }
		public List<JTree> Childs { get; } = new List<JTree>();

		public JTree(PropertyProvider year) : this(new[] { year }, null, -1) { }

		public JTree(IEnumerable<PropertyProvider> years) : this(years, null, -1) { }

		/// <param name="index">number of the series (version), -1 for the base series</param>
		public JTree(IEnumerable<PropertyProvider> years, string name, int index)
		{
			Name = name;
			Index = index;
			Items = (years ?? Enumerable.Empty<PropertyProvider>()).Where(y => y != null).Select(y => new Item { Year = y }).ToArray();
		}

		/// <summary>All items, this series first, then the children in order, numbered through.</summary>
		public IEnumerable<Item> All()
		{
			var all = Items.Concat(Childs.SelectMany(c => c.All())).ToArray();
			for (int i = 0; i < all.Length; i++) all[i].index = i;
			return all;
		}
	}
}
