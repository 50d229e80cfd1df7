/*
 * A generic drop-down that lists the labels of (label, value) pairs in a checked list box and
 * reports the checked rows as their values. Entries are added with Add before SetButton runs,
 * because CreateClient fills the list box once. Entries added later appear only after
 * UpdateClient. Row i of the list box always maps to entry i of m_list, so the two must stay in
 * the same order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Evdavik.Basics
{
  public class DropDownCheckedListBox<T> : DropDownControl
  {
    /// <summary>
    /// Row i of the list box shows the Key of entry i; CheckedItems uses that index to look up the
    /// Value.
    /// </summary>
    protected System.Collections.Generic.List<System.Collections.Generic.KeyValuePair<string, T>> m_list;

    public System.Collections.Generic.List<System.Collections.Generic.KeyValuePair<string, T>> List => m_list;

    public DropDownCheckedListBox() => m_list = new List<KeyValuePair<string, T>>();

    public void Add(string label, T value) => m_list.Add(new KeyValuePair<string,T>(label, value));

    /// <summary>
    /// SetButton calls this and discards any client passed to it. CheckOnClick toggles a row on its
    /// first click, and IntegralHeight=false lets the box show partly visible rows instead of
    /// shrinking to whole rows.
    /// </summary>
    protected override void CreateClient() 
    {
      m_client = new CheckedListBox() { CheckOnClick = true, IntegralHeight=false };

      UpdateClient();
    }

    public void UpdateClient()
    {
      // m_client exists only after SetButton has run CreateClient.
      if (m_client == null)
        throw new InvalidProgramException("call to UpdateClient before CreateClient");

      ((m_client as CheckedListBox)).Items.Clear();

      foreach (var kvp in m_list)
        ((m_client as CheckedListBox)).Items.Add(kvp.Key);
    }

    public System.Collections.Generic.List<T> CheckedItems
    {
      get
      {
        CheckedListBox clb = ((System.Windows.Forms.CheckedListBox)m_client);

        System.Collections.Generic.List<T> list = new System.Collections.Generic.List<T>();
        // CheckedIndices runs in row order. For example, with entries ("a",1), ("b",2), ("c",3)
        // and rows 0 and 2 checked, the result is [1,3].
        foreach (int i in clb.CheckedIndices)
        {
          list.Add(m_list[i].Value);
        }

        return list;
      }
      set
      {
        CheckedListBox clb = ((System.Windows.Forms.CheckedListBox)m_client);

        // Every row is set, so rows whose value is not in the list are unchecked. Contains uses
        // default equality for T, so duplicate values check all matching rows.
        for (int i = 0; i < m_list.Count; i++)
          clb.SetItemChecked(i, value.Contains(m_list[i].Value));
      }
    }
  }
}
