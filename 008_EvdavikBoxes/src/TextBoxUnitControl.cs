/*
 * Pairs a right-aligned text box with a unit label, and Unit and Content read and write their
 * texts.
 */
using System.Windows.Forms;

namespace Evdavik.Boxes {
  public partial class TextBoxUnitControl : UserControl
  {
    public TextBoxUnitControl() {
      InitializeComponent();
    }
    public string Unit {
      get {
        return LabelUnit.Text;
      }
      set {
        LabelUnit.Text = value;
      }
    }
    public string Content
    {
      get
      {
        return EditBox.Text;
      }
      set
      {
        EditBox.Text = value;
      }
    }
}
}
