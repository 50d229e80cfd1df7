/*
 * A drop-down filter editor built on a FilterControl that has a column box, a filter text box and
 * a comparer box. The Filter property turns the current choices into a FilterContent, and setting
 * Filter puts a FilterContent back into the controls. Columns are registered with Add before
 * SetButton, or UpdateClient must be called after adding them later.
 */
using Evdavik.BasicApp;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Evdavik.Basics
{
  public class DropDownFilter : DropDownControl
  {
    /// <summary>
    /// Columns in the order they appear in the column box.
    /// </summary>
    protected List<FilterColumn> m_list;
    
    public DropDownFilter() => m_list = new List<FilterColumn>();

    /// <summary>
    /// key becomes FilterColumn.id and ends up in FilterContent.column. description is the text the
    /// box shows.
    /// </summary>
    public void Add(string key, string description) => m_list.Add(new FilterColumn { id = key, label = description });

    /// <summary>
    /// Any client passed to SetButton is ignored in favour of a new FilterControl.
    /// </summary>
    protected override void CreateClient()
    {
      FilterControl fc = new FilterControl();

      m_client = fc;
      UpdateClient();
    }

    /// <summary>
    /// This is null until CreateClient has run.
    /// </summary>
    private FilterControl FC => (m_client as FilterControl);

    public void UpdateClient()
    {
      if (m_client == null)
        throw new InvalidProgramException("call to UpdateClient before CreateClient");

      // Clearing the items also clears the current column selection.
      FC.columnsBox.Items.Clear();

      foreach (FilterColumn kvp in m_list)
        FC.columnsBox.Items.Add(kvp);
    }

    public FilterContent Filter
    {
      get
      {
        // No chosen column means no filter at all, even if text was typed.
        if (FC.columnsBox.SelectedItem == null)
          return null;

        FilterColumn fa = (FilterColumn)FC.columnsBox.SelectedItem;

        FilterContent fc = new FilterContent();
        fc.column = fa.id;
        fc.content = FC.filterBox.Text;
        // Only the exact text "enthält nicht" sets the negated flag. Any other comparer text,
        // including empty, means a plain contains comparison.
        fc.notContainsComparison = (FC.comparerBox.Text == "enthält nicht");

        return fc;
      }
      // Column ids match case-insensitively. A null value or an unknown column clears the
      // selection and the filter text; the comparer box is then left unchanged.
      set
      {
        if (value != null)
        {
          foreach (FilterColumn item in FC.columnsBox.Items)
          {
            if (string.Equals(item.id, value.column, StringComparison.OrdinalIgnoreCase))
            {
              FC.columnsBox.SelectedItem = item;
              FC.filterBox.Text = value.content;
              // Writes one of the two strings the getter recognises, so reading Filter back gives
              // the same flag.
              FC.comparerBox.Text = value.notContainsComparison ? "enthält nicht" : "enthält";

              // The first matching column wins, and returning here skips the clearing below.
              return;
            }
          }
        }

        FC.columnsBox.SelectedItem = null;
        FC.filterBox.Text = string.Empty;
      }
    }
  }

  /// <summary>
  /// Item type of the column box. ToString supplies the label the box displays.
  /// </summary>
  public class FilterColumn
  {
    public string id;
    public string label;

    public override string ToString() => label;
  }
}
