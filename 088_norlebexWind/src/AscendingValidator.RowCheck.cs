using System;
using System.Windows.Forms;

namespace norlebex.Wind
{
  /// <summary>
  /// The rest of AscendingValidator: the column-list constructors KostenControl calls and the row
  /// check (min &lt;= plan &lt;= max, valid from &lt;= valid to); a falling pair marks the row's cells.
  /// </summary>
  public partial class AscendingValidator<T>
  {
    public AscendingValidator(DataGridView dgv, DataGridViewColumn c1, DataGridViewColumn c2)
      : this(dgv, new[] { c1, c2 }) { }

    public AscendingValidator(DataGridView dgv, DataGridViewColumn c1, DataGridViewColumn c2, DataGridViewColumn c3)
      : this(dgv, new[] { c1, c2, c3 }) { }

    void validateRow(int r)
    {
      DataGridViewRow row = m_dgv.Rows[r];
      bool ok = true;
      for (int i = 1; i < m_columns.Length; i++)
      {
        object a = row.Cells[m_columns[i - 1].Index].Value, b = row.Cells[m_columns[i].Index].Value;
        if (a is T ta && b is T tb && ta.CompareTo(tb) > 0) ok = false;
      }
      string text = ok ? string.Empty : "Werte müssen aufsteigend sein";
      foreach (var c in m_columns) row.Cells[c.Index].ErrorText = text;
    }
  }
}
