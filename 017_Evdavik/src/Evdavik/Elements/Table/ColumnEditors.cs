/*
 * Holds one optional cell editor per column in a fixed-size array. An empty slot is null, and an
 * index at or past the column count throws ArgumentOutOfRangeException.
 */
using System;
using Evdavik.Formatting;

namespace Evdavik.Elements.Table
{
    public class ColumnEditors
    {
        protected readonly CellEditor[] columnEditor;
        public ColumnEditors(int columns)
        {
            columnEditor = new CellEditor[columns];
        }
        public CellEditor this[int column]
        {
            get
            {
                if (column >= columnEditor.Length) throw new ArgumentOutOfRangeException("column");
                return columnEditor[column];
            }
            set
            {
                if (column >= columnEditor.Length) throw new ArgumentOutOfRangeException("column");
                columnEditor[column] = value;
            }
        }
    }
}
