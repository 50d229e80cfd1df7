/*
 * Binds a ComboBox's selected index to an integer data member.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace Evdavik.TransferItems {
    public class TransferDropDownCombo : TransferItem {
        public TransferDropDownCombo(ComboBox formitem, object container, string dataitem) : base(formitem, container, dataitem) {
        }

        public override void DataToForm() {
            checked {
                // An index at or beyond the item count leaves the selection unchanged, e.g. data 3
                // with three items. A negative value still reaches SelectedIndex.
                if (Conversions.ToInteger(data) < ((ComboBox)formitem).Items.Count)
                {
                    ((ComboBox)formitem).SelectedIndex = Conversions.ToInteger(data);
                }
            }
        }

        public override void FormToData() {
            // With nothing selected, -1 is written back.
            data = ((ComboBox)formitem).SelectedIndex;
        }
    }
}
