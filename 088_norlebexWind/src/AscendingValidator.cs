/*
 * Keeps a DataGridView's rows checked by hooking two grid events: each finished cell validation
 * rechecks that cell's row through validateRow, and each data binding completion that resets the
 * list or changes an item rechecks every row. The column list, which must hold at least two
 * entries, is stored for validateRow.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;

namespace norlebex.Wind
{
  public partial class AscendingValidator<T> where T : IComparable<T>
  {
    DataGridViewColumn[] m_columns;
    DataGridView m_dgv;

    public AscendingValidator(DataGridView dgv,DataGridViewColumn column)
      : this(dgv,new DataGridViewColumn[] { column }) { }

    public AscendingValidator(DataGridView dgv,DataGridViewColumn[] columns)
    {
      if (columns == null)
        throw new ArgumentNullException("TriangleValidator.Columns");

      if (columns.Length < 2)
        throw new ArgumentException("TriangleValidator has less than 2 column");

      m_columns = columns;
      m_dgv = dgv;
      dgv.CellValidated += new DataGridViewCellEventHandler(dgv_CellValidated);
      dgv.DataBindingComplete += new DataGridViewBindingCompleteEventHandler(dgv_DataBindingComplete);
    }

    void dgv_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
    {
      // A reset and an item change are handled alike: both walk every row from 0 to RowCount - 1.
      if (e.ListChangedType == ListChangedType.Reset) {
        for (int r = 0; r < m_dgv.RowCount; r++) validateRow(r);
      }
      if (e.ListChangedType == ListChangedType.ItemChanged) {
        for (int r = 0; r < m_dgv.RowCount; r++) validateRow(r);
      }
    }

    void dgv_CellValidated(object sender, DataGridViewCellEventArgs e)
    {
      validateRow(e.RowIndex);
    }
  }
}
