/*
 * Binds a CheckBox to a data member. DataToForm checks the box when the data converts to true, and
 * FormToData writes the checked state back as a bool.
 */
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace Evdavik.TransferItems {
    public class TransferCheckbox : TransferItem {
        public TransferCheckbox(CheckBox formitem, object container, string dataitem) : base(formitem, container, dataitem) {
        }

        public override void DataToForm() {
            ((CheckBox)formitem).Checked = Conversions.ToBoolean(data);
        }

        public override void FormToData() {
            data = ((CheckBox)formitem).Checked;
        }
    }
}
