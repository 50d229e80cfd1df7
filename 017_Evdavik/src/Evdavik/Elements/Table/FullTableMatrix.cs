/*
 * Keeps a table matrix in memory as two parallel row-by-column arrays, one for values and one for
 * per-cell property tables, plus a declared type per column that drives the choice of cell editor.
 * Initialize must run before use, since Rows and Columns read the value array. The row operations
 * rebuild both arrays together so each cell's value and properties stay aligned, then raise
 * DimensionChanged. Only Initialize changes the column count.
 */
using System;
using System.Collections;
using System.Linq;
using Evdavik.Formatting;

namespace Evdavik.Elements.Table
{
    public class FullTableMatrix : BaseTableMatrix
    {
        protected object[,] data;
        /// <summary>
        /// A null entry means the cell has no local properties yet; CreatePropertyTable fills it on
        /// demand.
        /// </summary>
        protected System.Collections.Hashtable[,] prop;
        protected System.Type[] columntypes;
        protected ColumnEditors ce;
        /// <summary>
        /// Leaves the arrays unset, so Initialize must be called before any access.
        /// </summary>
        public FullTableMatrix()
        {

        }

        public FullTableMatrix(int rows, int columns, System.Type typeofallcolumns)
        {
            Initialize(rows, columns, typeofallcolumns);
        }

        public FullTableMatrix(int rows, System.Type[] columntypes)
        {
            Initialize(rows, columntypes);
        }
        [System.Xml.Serialization.XmlIgnore]
        public ColumnEditors ColumnEditor
        {
            get { return ce; }
        }

        /// <summary>
        /// Gives every column the same type; for example, 3 columns of double become a three-entry
        /// type array.
        /// </summary>
        public virtual void Initialize(int rows, int columns, System.Type typeofallcolumns)
        {
            Type[] types = new Type[columns];
            for (int i = 0; i < columns; i++) types[i] = typeofallcolumns;
            Initialize(rows, types);
        }

        /// <summary>
        /// Discards any previous contents and sets both metric collections to the new dimensions;
        /// the types array is stored by reference.
        /// </summary>
        public virtual void Initialize(int rows, System.Type[] types)
        {
            data = new object[rows, types.Length];
            prop = new System.Collections.Hashtable[rows, types.Length];
            columntypes = types;
            rc.Count = rows;
            coc.Count = types.Length;
            ce = new ColumnEditors(types.Length);
        }

        /// <summary>
        /// Resizes to a new row count with the same columns. With preserve, the first min(old, new)
        /// rows keep their values and properties: 5 rows reinitialized to 3 keep rows 0 to 2, while
        /// growing leaves the added rows empty.
        /// </summary>
        public virtual void Reinitialize(int rows, bool preserve)
        {
            int ro = Rows;
            object[,] dc = data;
            Hashtable[,] pc = prop;
            data = new object[rows, Columns];
            prop = new Hashtable[rows, Columns];
            rc.Count = rows;
            if (preserve)
            {
                for (int r = 0; r < Math.Min(rows, ro); r++)
                    for (int c = 0; c < Columns; c++)
                    {
                        data[r, c] = dc[r, c];
                        prop[r, c] = pc[r, c];
                    }
            }
            OnDimensionChanged();
        }
        public void InsertLine(int position)
        {
            InsertLine(position, 1);
        }

        /// <summary>
        /// Inserts count empty rows before row: rows above it stay and the rest move down by count.
        /// With 4 rows, InsertLine(1, 2) keeps row 0, moves rows 1 to 3 to rows 3 to 5, and leaves
        /// rows 1 and 2 empty.
        /// </summary>
        public virtual void InsertLine(int row, int count)
        {
            int ro = Rows;
            object[,] dc = data;
            Hashtable[,] pc = prop;
            data = new object[ro + count, Columns];
            prop = new Hashtable[ro + count, Columns];
            rc.Count = ro + count;
            for (int r = 0; r < row; r++)
                for (int c = 0; c < Columns; c++)
                {
                    data[r, c] = dc[r, c];
                    prop[r, c] = pc[r, c];
                }
            for (int r = row; r < ro; r++)
                for (int c = 0; c < Columns; c++)
                {
                    data[r + count, c] = dc[r, c];
                    prop[r + count, c] = pc[r, c];
                }
            OnDimensionChanged();
        }

        /// <summary>
        /// Exchanges only the values of two rows, column by column; property tables and row metrics
        /// stay where they are, and no event is raised.
        /// </summary>
        public void SwapLineData(int row1, int row2)
        {
            {
                for (int c = 0; c < Columns; c++)
                {
                    object temp = data[row1, c];
                    data[row1, c] = data[row2, c];
                    data[row2, c] = temp;

                }
            }
        }

        public void DeleteLine(int row)
        {
            DeleteLine(row, 1);
        }

        /// <summary>
        /// A start row past the end does nothing, and count is clamped to the rows that remain, so
        /// DeleteLine(3, 10) on 5 rows removes rows 3 and 4. Following rows move up by count.
        /// </summary>
        public virtual void DeleteLine(int row, int count)
        {
            if (row >= Rows) return;
            int ro = Rows;
            if (count > ro - row) count = ro - row;
            object[,] dc = data;
            Hashtable[,] pc = prop;
            data = new object[ro - count, Columns];
            prop = new Hashtable[ro - count, Columns];
            rc.Count = ro - count;
            for (int r = 0; r < row; r++)
                for (int c = 0; c < Columns; c++)
                {
                    data[r, c] = dc[r, c];
                    prop[r, c] = pc[r, c];
                }
            for (int r = row; r < ro - count; r++)
                for (int c = 0; c < Columns; c++)
                {
                    data[r, c] = dc[r + count, c];
                    prop[r, c] = pc[r + count, c];
                }
            OnDimensionChanged();
        }

        /// <summary>
        /// Nulls every value but keeps property tables and dimensions, and raises no change events.
        /// </summary>
        public void ClearValues()
        {
            for (int r = 0; r < rc.Count; r++)
            {
                for (int c = 0; c < coc.Count; c++)
                {
                    data[r, c] = null;
                }
            }
        }

        public override int Rows { get { return data.GetLength(0); } }

        public override int Columns { get { return data.GetLength(1); } }

        protected override object GetEditValue(int row, int column)
        {
            return data[row, column];
        }

        protected override void SetEditValue(int row, int column, object value)
        {
            data[row, column] = value;
        }

        protected override System.Collections.Hashtable CreatePropertyTable(int row, int column)
        {
            // Works once per cell: a second call for the same position throws, which
            // TableCell.SetProperty avoids by calling it only while its own table is null.
            if (prop[row, column] != null) throw new System.InvalidOperationException("Property table already exists");
            prop[row, column] = new System.Collections.Hashtable();
            return prop[row, column];
        }

        protected override System.Collections.Hashtable GetProperties(int row, int column)
        {
            return prop[row, column];
        }

        protected override System.Type GetValueType(int row, int column)
        {
            return columntypes[column];
        }

        /// <summary>
        /// An editor set in ColumnEditor wins first, then the column type picks a bool, date or
        /// string editor. Value types, nullable ones included, get a typed CellEditor: double uses
        /// the cell's FormatString when set, and float uses it only if it converts floats.
        /// Otherwise a UniversalConvertible for the type is built by reflection. Other reference
        /// types raise NotSupportedException.
        /// </summary>
        public override CellEditor GetCellEditor(int row, int column)
        {
            if (ColumnEditor[column] != null) return ColumnEditor[column];
            Type t = GetValueType(row, column);
            if (t == typeof(bool))
            {
                return new BoolEditor();
            }

            if (t == typeof(DateTime))
            {
                return new DateEditor();
            }
            if (t == typeof(string))
            {
                return new CellEditor(t);
            }
            if (t != null && t.IsValueType)
            {
                var c = this[row, column];
                if(t==typeof(double) | t == typeof(double?))
                {
                    if (c.FormatString != null)
                    {
                        return new CellEditor<double>(c.FormatString);
                    }
                }
                if (t == typeof(float) | t == typeof(float?))
                {
                    if (c.FormatString is INumberConvertible<float> conv)
                    {
                        return new CellEditor<float>(conv);
                    }
                }
                // Reflection builds UniversalConvertible and CellEditor for the runtime type; for
                // example, int gives CellEditor<int>.
                object conv1 = Activator.CreateInstance(typeof(UniversalConvertible<>).MakeGenericType(new Type[] { t }));
                return (CellEditor)Activator.CreateInstance(typeof(CellEditor<>).MakeGenericType(new Type[] { t }), new object[] { conv1 });
            }
            else throw new NotSupportedException(string.Format("Unknown Type {0} in Column {1}", t.FullName, column));
        }
    }
}
