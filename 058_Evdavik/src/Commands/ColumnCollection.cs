/*
 * Keeps column definitions keyed by name with a caller-supplied comparer, and offers filtered and
 * derived views over them. ColumnSettingsCollection gathers the settings objects of the
 * definitions it is given and keeps a per-column sort state, where clicking one column clears the
 * sort flag on every other column.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Commands
{
    public class ColumnCollection : System.Collections.ObjectModel.KeyedCollection<string, ColumnDefinition>
    {
        public ColumnCollection(IEqualityComparer<string> comparer) : base(comparer)
        {

        }
        /// <summary>
        /// Each element goes through Add, so a name that is a duplicate under the comparer throws,
        /// as KeyedCollection.Add does.
        /// </summary>
        public ColumnCollection(IEqualityComparer<string> comparer, IEnumerable<ColumnDefinition> elements) : base(comparer)
        {
            foreach (var elem in elements)
                Add(elem);
        }

        protected override string GetKeyForItem(ColumnDefinition item)
        {
            return item.name;
        }

        public IEnumerable<ColumnDefinition> ColumnsByName(IEnumerable<string> keys)
        {
            if (keys == null)
                yield break;

            // Lookup names are trimmed and matched ignoring case, whatever comparer the collection
            // uses. Results keep collection order, not key order. For example, keys " Amount" and
            // "amount" select the one column named "AMOUNT".
            var myColumns = keys.Select(x => x.Trim()).ToHashSet(StringComparer.OrdinalIgnoreCase);
            foreach (var column in this)
            {
                if (myColumns.Contains(column.name))
                    yield return column;
            }
        }
        public IEnumerable<ColumnSettings> GlobalSettings
        {
            get
            {
                // Yields the definitions' own settings instances, so changes made through them
                // reach the columns.
                return Items.Select(x => x.settings);
            }
        }

        public int TotalSpan
        {
            get
            {
                int iResult = 0;
                foreach (var col in this.Items)
                {
                    // A span of zero or less still counts as one column, so spans 0, 2 and 1 total
                    // 4.
                    iResult += Math.Max(1, col.span);
                }
                return iResult;
            }
        }

        public IEnumerable<ColumnSettings> NewSettings
        {
            get
            {
                // Builds fresh settings that carry only the column name, and builds them anew on
                // each enumeration.
                return Items.Select(x => new ColumnSettings() { name = x.name });
            }
        }

        public IEnumerable<string> GetNames()
        {
            return Items.Select(x => x.name);
        }




    }


    public class ColumnSettingsCollection
    {
        public System.Collections.ObjectModel.Collection<ColumnSettings> m_settings;

        public ColumnSettingsCollection(IEnumerable<ColumnDefinition> definitions)
        {
            m_settings = new System.Collections.ObjectModel.Collection<ColumnSettings>();

            foreach(var def in definitions)
            {
                m_settings.Add(def.settings);
            }
        }

        public void OnSortClicked(int index)
        {
            // The clicked column toggles through AlterSort and every other column's flag is
            // cleared. An index out of range just clears them all.
            for(int u = 0; u < m_settings.Count; u++)
            {
                if (u == index)
                    m_settings[u].AlterSort();
                else
                    m_settings[u].sorted = false;
            }                
        }
    }
}
