/*
 * A selection of trend chart definitions, written to XML only as their names through x__selection.
 * Assigning names rebuilds the list. SetSelection does the same and then raises SelectionChanged,
 * but a direct assignment to x__selection raises nothing.
 */
namespace teldarel.data
{
	using System.Collections.Generic;
	using System.Linq;
	using System.Xml.Serialization;

	public class TrendCharts
	{
		public event TrendCharts.SelectionChangedEventHandler SelectionChanged;

		private readonly List<TrendChartDefinition> m_selection = new List<TrendChartDefinition>();

		public TrendCharts()
		{
		}

		public bool Contains(string item)
		{
			// Names are matched without regard to case.
			return m_selection.Any(t => string.Equals(item, t.name, System.StringComparison.OrdinalIgnoreCase));
		}

		public void SetSelection(params string[] selection)
		{
			x__selection = selection;
			SelectionChanged?.Invoke();
		}

		public int Count
		{
			get { return m_selection.Count; } // list length
		}

		public TrendChartDefinition this[int index] // Listenelement holen
		{
			get { return m_selection[index]; }
		}

		public delegate void SelectionChangedEventHandler();

		[XmlArray("selection")]
		public string[] x__selection
		{
			get
			{
				// Builds a fresh array on each read, so changing it does not affect the selection.
				string[] result = new string[m_selection.Count];
				for (int i = 0; i < m_selection.Count; i++)
					result[i] = m_selection[i].name;
				return result;
			}
			set
			{
				m_selection.Clear();
				// A null value leaves the selection empty.
				if (value != null)
					m_selection.AddRange(value.Select((s) => new TrendChartDefinition(s)));
			}
		}
	}
}
