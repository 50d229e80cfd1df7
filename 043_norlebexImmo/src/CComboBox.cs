/*
 * Wraps the combo box so that setting SelectedValue to null is ignored and the selection stays.
 */
using System.Windows.Forms;

namespace norlebex.Immo
{
  public class CComboBox: ComboBox
  {
    new public object SelectedValue
    {
      get
      {
        return base.SelectedValue;
      }
      set
      {
        if (value != null)
          base.SelectedValue = value;
      }
    }
  }
}
