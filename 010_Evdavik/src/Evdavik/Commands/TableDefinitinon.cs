/*
 * Describes the columns of a table view and their settings. ColumnCollection keys definitions by
 * name, resolves lists of names and sums spans. ColumnSettingsCollection gathers the definitions'
 * settings objects, and after a header click only the clicked column stays sorted.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Collections.ObjectModel;
using System.Linq;

namespace Evdavik.Commands
{
	public class ColumnDefinition
	{
		public String name;
		public Object label;
		public bool cangroup;
		public DataGridViewContentAlignment align;
		public float minwidth;
		public float maxwidth;
		/// <summary>
		/// Number of grid columns this column occupies; TotalSpan counts values below 1 as 1.
		/// </summary>
		public int span;

		public ColumnSettings settings;

		public ColumnDefinition()
		{
			align = DataGridViewContentAlignment.TopLeft;
			span = 1;
		}
		public ColumnDefinition(String name, Object label)
			: this()
		{
			this.name = name;
			this.label = label;
		}
		public ColumnDefinition(String name, Object label, bool cangroup)
			: this(name, label)
		{
			this.cangroup = cangroup;
		}
		public ColumnDefinition(String name, Object label, DataGridViewContentAlignment align)
			: this(name, label)
		{
			this.align = align;
		}
		public ColumnDefinition(String name, Object label, bool cangroup, DataGridViewContentAlignment align)
			: this(name, label, cangroup)
		{
			this.align = align;
		}
	}

	public class ColumnCollection : KeyedCollection<String, ColumnDefinition>
	{
		public ColumnCollection(IEqualityComparer<string> comparer)
			: base(comparer)
		{
		}
		public ColumnCollection(IEqualityComparer<string> comparer, IEnumerable<ColumnDefinition> elements)
			: base(comparer)
		{
			foreach (var ele in elements)
			{
				Add(ele);
			}
		}
		protected override string GetKeyForItem(ColumnDefinition item)
		{
			return item.name;
		}

		public IEnumerable<ColumnDefinition> ColumnsByName(IEnumerable<string> keys)
		{
			foreach (var key in keys)
			{
				// Keys are trimmed and unknown names are skipped, keeping the order of keys. The
				// lookup dictionary stays null until the first item is added, so an empty
				// collection yields nothing.
				if (Dictionary != null && Dictionary.TryGetValue(key.Trim(), out var col))
				{
					yield return col;
				}
			}
		}

		public IEnumerable<ColumnSettings> GlobalSettings =>
			Items.Select(x => x.settings);

		public int TotalSpan
		{
			get
			{
				// For example, spans 1, 3 and 0 give 1 + 3 + 1 = 5.
				int total = 0;
				foreach(var col in Items)
				{
					total += Math.Max(1, col.span);
				}
				return total;
			}
		}
		/// <summary>
		/// Each enumeration creates fresh ColumnSettings carrying only the names, so two
		/// enumerations yield different objects.
		/// </summary>
		public IEnumerable<ColumnSettings> NewSettings =>
			Items.Select(x =>
				new ColumnSettings
				{
					name = x.name
				});

		public IEnumerable<string> GetNames() =>
			Items.Select(x => x.name);
	}

	public class ColumnSettingsCollection
	{
		public Collection<ColumnSettings> m_settings;

		public ColumnSettingsCollection(IEnumerable<ColumnDefinition> definitions)
		{
			m_settings = new Collection<ColumnSettings>();
			foreach (var def in definitions)
			{
				// Keeps the definitions' own settings objects, so sort changes made here also show
				// in ColumnDefinition.settings.
				m_settings.Add(def.settings);
			}
		}

		/// <summary>
		/// The clicked column advances its sort cycle and every other column is set to unsorted
		/// without raising SortChanged. Because AlterSort runs inside the loop, a SortChanged
		/// subscriber still sees later columns in their old state. An index outside the range just
		/// clears all columns.
		/// </summary>
		public void OnSortClicked(int index)
		{
			for (int i = 0; i < m_settings.Count; i++)
			{
				if (i == index)
				{
					m_settings[i].AlterSort();
				}
				else
				{
					m_settings[i].sorted = false;
				}
			}
		}
	}
}
