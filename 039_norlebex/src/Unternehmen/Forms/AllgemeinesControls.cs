using System.Windows.Forms;
using RowSet;

namespace norlebex.Unternehmen.Forms
{
  /// <summary>The page itself: a user control hosted by AllgemeinesNode (the designer half holds the layout).</summary>
  public partial class Allgemeines : UserControl { }

  /// <summary>Text box of the company form; with Nummerisch it takes numbers only (PositiveInteger: digits only).</summary>
  public class TextCurrencyEdit : TextBox
  {
    public bool CheckIntegralOnWrite { get; set; }
    public bool Nummerisch { get; set; }
    public bool PositiveDouble { get; set; }
    public bool PositiveInteger { get; set; }
    /// <summary>Once the user has changed the text, the box turns read-only.</summary>
    public bool ReadOnlyAfterDirty { get; set; }

    protected override void OnKeyPress(KeyPressEventArgs e)
    {
      if (Nummerisch && !char.IsControl(e.KeyChar) && !char.IsDigit(e.KeyChar))
      {
        bool allowed = !PositiveInteger && (e.KeyChar == ',' || e.KeyChar == '.' || (!PositiveDouble && e.KeyChar == '-'));
        if (!allowed) e.Handled = true;
      }
      base.OnKeyPress(e);
    }

    protected override void OnTextChanged(System.EventArgs e)
    {
      base.OnTextChanged(e);
      if (ReadOnlyAfterDirty && Focused) ReadOnly = true;
    }
  }

  /// <summary>Multi-line remark box; Tag1 is a second free tag.</summary>
  public class LabeledTextBox : TextBox
  {
    public string Tag1 { get; set; }
  }

  /// <summary>Drop-down list whose entries come from ddList.</summary>
  public class DropDownCombo : ComboBox
  {
    string[] m_list;
    public DropDownCombo() { DropDownStyle = ComboBoxStyle.DropDownList; }
    public string[] ddList
    {
      get { return m_list; }
      set { m_list = value; Items.Clear(); if (value != null) Items.AddRange(value); }
    }
  }

  /// <summary>Combo box editing a free string (e.g. the country).</summary>
  public class StringComboBox : ComboBox { }
}

namespace norlebex.Unternehmen
{
  /// <summary>One editable string as a row of a rowset.</summary>
  public class StringWrap
  {
    public string text { get; set; } = string.Empty;
  }

  /// <summary>Rowset of strings (the employee names), read and written as a plain array.</summary>
  public class StringList : RowSetList<StringWrap>
  {
    protected override StringWrap CreateObject() { return new StringWrap(); }
    public string[] StringArray
    {
      get { return System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Select(list, s => s.text)); }
      set { list.Clear(); if (value != null) foreach (var s in value) list.Add(new StringWrap { text = s }); }
    }
  }
}

namespace norlebex.Unternehmen.Forms
{
  /// <summary>Caption of a field of the general company data (text key "Allg.&lt;field&gt;"; the field name when untranslated).</summary>
  public static class AllgemeinesTitles
  {
    public static string Title(string field)
    {
      var s = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)?["Allg." + field];
      return string.IsNullOrEmpty(s) || s == "Allg." + field ? char.ToUpper(field[0]) + field.Substring(1) : s;
    }
  }
}
