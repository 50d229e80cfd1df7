using System;
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Windows.Forms;

namespace Evdavik.Commands
{
    public class FilterContent
    {
        public FilterContent()
        {
        }
        /// <summary>
        /// The column to search in
        /// </summary>
        public string column;
        public string content;
        public bool notContainsComparison;

        public bool IsEmpty
        {
            // A filter counts as empty when either the column or the search text is missing or
            // empty.
            get { return string.IsNullOrEmpty(column) ? true : string.IsNullOrEmpty(content); }
        }
    }

    /// <summary>
    /// ToString returns the label so lists show the label, while Content holds the value used for
    /// grouping.
    /// </summary>
    public class GroupingData
    {
        protected readonly string m_label;
        private readonly string m_content;

        public GroupingData(string label, string content)
        {
            this.m_label = label;
            this.m_content = content;
        }

        public override string ToString()
        {
            return this.m_label;
        }

        public string Content
        {
            get { return m_content; }
        }
    }

    public class ColumnSettings
    {
        /// <summary>
        /// -1 in width and index means no value is stored.
        /// </summary>
        public ColumnSettings()
        {
            width = -1;
            index = -1;
        }
        public string name { get; set; }
        /// <summary>
        /// Is the column visible ?
        /// </summary>
        public bool visible { get; set; }
        /// <summary>
        /// Width in Pixels
        /// </summary>
        public int width { get; set; }
        /// <summary>
        /// Number in order of appearence from left to right
        /// </summary>
        public int index { get; set; }
        /// <summary>
        /// Is it sorted ?
        /// </summary>
        public bool sorted { get; set; }
        /// <summary>
        /// Ordering criteria
        /// </summary>
        public ListSortDirection direction { get; set; }
        public delegate void SortChangedHandler(ColumnSettings sender);
        /// <summary>
        /// notified after changed user&lt;-&gt;ListSortDirection-coupling
        /// </summary>
        public event SortChangedHandler SortChanged;
        /// <summary>
        /// Change the direction
        /// </summary>
        public void AlterSort()
        {
            if (!this.sorted)
                this.sorted = true;  // never sorted before, sort now !
            else
            {
                if (this.direction == ListSortDirection.Ascending)
                    this.direction = ListSortDirection.Descending;
                else
                    this.direction = ListSortDirection.Ascending;
            }
            if (SortChanged != null)
                SortChanged(this);
        }
    }

    /// <summary>
    /// GenericCollection to save TableSettings
    /// </summary>
    public class UserTableSettings : KeyedCollection<string, UserSettings>
    {
        /// <summary>
        /// Names are compared ignoring case, so settings named "Orders" and "ORDERS" share one key.
        /// </summary>
        public UserTableSettings() : base(StringComparer.InvariantCultureIgnoreCase) { }

        protected override string GetKeyForItem(UserSettings item)
        {
            return item.name;
        }

        /// <summary>
        /// Adds only when this exact instance is absent; another item with the same name makes Add
        /// throw a duplicate-key exception and is not replaced.
        /// </summary>
        public void SetItem(UserSettings item)
        {
            if (!Contains(item))
                Add(item);
        }

        /// <summary>
        /// Returns null instead of throwing when no settings exist for the name.
        /// </summary>
        public UserSettings GetItem(string key)
        {
            if (Contains(key))
                return base[key];
            return null;
        }

        public static readonly SettingsKey<UserTableSettings> DefaultSettingsName = "TableSettings";

    }

    [DebuggerDisplay("ColumnDefinition {name}")]
    public class ColumnDefinition
    {
        /// <summary>
        /// Defaults to top-left alignment and a span of one column.
        /// </summary>
        public ColumnDefinition()
        {
            align = DataGridViewContentAlignment.TopLeft;
            span = 1;
        }
        public ColumnDefinition(string name, object label) : this()
        {
            this.name = name; this.label = label;
        }

        public ColumnDefinition(string name, object label, bool cangroup) : this(name, label) { this.cangroup = cangroup; }
        public ColumnDefinition(string name, object label, DataGridViewContentAlignment align) : this(name, label) { this.align = align; }
        public ColumnDefinition(string name, object label, bool cangroup, DataGridViewContentAlignment align) : this(name, label, cangroup) { this.align = align; }
        /// <summary>
        /// The name of the column in the source
        /// </summary>
        /// <example>MANDANT, AUFTRAGSNR</example>
        public string name;
        /// <summary>
        /// Label, can be a function of column-Definition
        /// </summary>
        public object label;
        /// <summary>
        /// Indicates if the user can group by this column
        /// </summary>
        public bool cangroup;
        /// <summary>
        /// The alignment of the column's content
        /// </summary>
        public DataGridViewContentAlignment align;
        /// <summary>
        /// Minimum width in Pixels
        /// </summary>
        public float minwidth;
        /// <summary>
        /// Maximum width in Pixels
        /// </summary>
        public float maxwidth;
        /// <summary>
        ///  Number of columns used
        /// </summary>
        public int span;
        /// <summary>
        /// User Settings
        /// </summary>
        public ColumnSettings settings;
    }
}
