/*
 * Holds per-user table layout: column settings with a three-step sort cycle, per-table
 * UserSettings that notify about filter and checked-column changes, and a collection of those
 * settings keyed by table name, ignoring case.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Linq;
using Evdavik.Infrastructure.Attributes;

namespace Evdavik.Commands

{
	public class ColumnSettings
	{
		public String name { get; set; }
		public bool visible { get; set; }
		public int width { get; set; }
		public int index { get; set; }
		public bool sorted { get; set; }
		public ListSortDirection direction { get; set; }
		public delegate void SortChangedHandler(ColumnSettings sender);

		public event SortChangedHandler SortChanged;

		/// <summary>
		/// A value of -1 in width or index marks it as not set, and GetValue treats any negative
		/// width as missing.
		/// </summary>
		public ColumnSettings()
		{
			width = -1;
			index = -1;
		}
		/// <summary>
		/// Cycles unsorted → ascending → descending → ascending. The first step keeps the current
		/// direction, which is Ascending for a new instance. SortChanged is raised after every
		/// step.
		/// </summary>
		public void AlterSort()
		{
			if(!sorted)
			{
				sorted = true;
			}
			else if(direction == ListSortDirection.Ascending)
			{
				direction = ListSortDirection.Descending;
			}
			else
			{
				direction = ListSortDirection.Ascending;
			}
			SortChanged?.Invoke(this);
		}
	}

	public class UserSettings : INotifyPropertyChanged
	{
		public String name;
		
		public readonly List<ColumnSettings> settings;
		public readonly List<string> checkedoptions;
		readonly List<string> m_checkedcolumns;
		FilterContent m_filter;

		public event PropertyChangedEventHandler PropertyChanged;

		public FilterContent Filter
		{
			get => m_filter;
			set 
			{
				m_filter = value;
				OnNotifyPropertyChanged("Filter");
			}
		}

		public UserSettings()
		{
			settings = new List<ColumnSettings>();
			checkedoptions = new List<string>();
			m_checkedcolumns = new List<string>();
		}


		protected void OnNotifyPropertyChanged(String name)
		{
			PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
		}

		/// <summary>A stored column width by name (037 Schadenhistorie); defaultValue when none is stored.</summary>
		public int GetValue(string name, int defaultValue)
		{
			var cs = settings.Find(x => string.Equals(x.name, name, StringComparison.InvariantCultureIgnoreCase));
			return cs != null && cs.width >= 0 ? cs.width : defaultValue;
		}

		public void SetValue(string name, int value)
		{
			var cs = settings.Find(x => string.Equals(x.name, name, StringComparison.InvariantCultureIgnoreCase));
			// Creates the entry on first use: SetValue("Date", 120) on an empty list adds one
			// ColumnSettings with width 120.
			if (cs == null) settings.Add(cs = new ColumnSettings { name = name });
			cs.width = value;
		}
		public string [] checkedcolumns
		{
			get { return m_checkedcolumns.ToArray(); }
			set
			{
				// Compares the old and new lists as sets, ignoring case and order. Stored [A, B]
				// and new [b, a] leave nothing, so there is no change and no event; new [A] leaves
				// {B}, so the list is replaced.
				var hs = new HashSet<string>(m_checkedcolumns, StringComparer.InvariantCultureIgnoreCase);
				hs.SymmetricExceptWith(value);
				if(hs.Count != 0)
				{
					m_checkedcolumns.Clear();
					foreach (var col in value)
					{
						m_checkedcolumns.Add(col.Trim());
					}
					OnNotifyPropertyChanged("checkedcolumns");
				}
			}
		}
	}

	public class UserTableSettings : KeyedCollection<String, UserSettings>
	{
		public UserTableSettings()
			: base(StringComparer.InvariantCultureIgnoreCase)
		{
		}
		protected override string GetKeyForItem(UserSettings item)
		{
			return item.name;
		}

		/// <summary>
		/// Adds the instance only if it is not already contained; a different instance whose name
		/// is already present makes Add throw.
		/// </summary>
		public void SetItem(UserSettings item)
		{
			if(!Contains(item))
			{
				this.Add(item);
			}
		}

		/// <summary>
		/// Returns null for an unknown name instead of throwing.
		/// </summary>
		public UserSettings GetItem(String key)
		{
			if (this.Contains(key))
			{
				return this[key];
			}
			return null;
		}

		public static readonly Evdavik.SettingsKey<UserTableSettings> DefaultSettingsName = (Evdavik.SettingsKey<UserTableSettings>)"TableSettings";
	}
}
