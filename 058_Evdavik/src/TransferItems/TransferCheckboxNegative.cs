/*
 * Binds a CheckBox to a data member with the meaning inverted. True data leaves the box unchecked,
 * and a checked box writes false back to the data.
 */
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace Evdavik.TransferItems {
    public class TransferCheckboxNegative : TransferItem {
        public TransferCheckboxNegative(CheckBox formitem, object container, string dataitem) : base(formitem, container, dataitem) {
        }

        public override void DataToForm() {
            ((CheckBox)formitem).Checked = !Conversions.ToBoolean(data);
        }

        public override void FormToData() {
            data = !((CheckBox)formitem).Checked;
        }
    }
}
