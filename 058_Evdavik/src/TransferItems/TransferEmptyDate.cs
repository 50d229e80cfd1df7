/*
 * Binds a date data member to a DateTimePicker or text control that may also be empty. A DateTime
 * with zero ticks (DateTime.MinValue), or data that is not a DateTime, stands for "no date". An
 * empty value shows as blank text or an unchecked picker checkbox, and an empty field is stored as
 * a zero-ticks DateTime.
 */
using System;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows.Forms;
using Evdavik.Services;

namespace Evdavik.TransferItems {
    public class TransferEmptyDate : TransferItem {
        public TransferEmptyDate(Control formitem, object container, string dataitem) : base(formitem, container, dataitem) {
        }

        public override void DataToForm() {
            // Data that is not a DateTime, such as null, is shown as empty.
            if (!(data is DateTime))
            {
                formitem.Text = "";
                if (((formitem) is DateTimePicker) && ((DateTimePicker)formitem).ShowCheckBox) {
                    ((DateTimePicker)formitem).Checked = false;
                }
                return;
            }

            // Zero ticks means no date. A picker without a checkbox keeps whatever value it
            // already showed.
            if (Conversions.ToDate(data).Ticks == 0) {
                if (((formitem) is DateTimePicker)) {
                    if (((DateTimePicker)formitem).ShowCheckBox)
                        ((DateTimePicker)formitem).Checked = false;
                } else {
                    formitem.Text = "";
                }
            } else {
                if (!((formitem) is DateTimePicker)) {
                    formitem.Text = data.ToString();
                } else {
                    if (((DateTimePicker)formitem).ShowCheckBox)
                        ((DateTimePicker)formitem).Checked = true;
                    ((DateTimePicker)formitem).Value = Conversions.ToDate(data);
                }
            }
        }

        public override void FormToData() {
            DateTime temp;
            if (((formitem) is DateTimePicker) && ((DateTimePicker)formitem).ShowCheckBox) {
                // An unchecked picker checkbox reads as empty, whatever date the picker still
                // holds.
                temp = ((DateTimePicker)formitem).Checked == false ? new DateTime(0L) : ((DateTimePicker)formitem).Value;
            } else {
                // Blank text reads as empty. Non-blank text that DateTime.Parse rejects throws a
                // FormatException, the same text that validate reports as invalid.
                temp = (formitem.Text.Trim() ?? "") != ""
                    ? DateTime.Parse(formitem.Text.Trim())
                    : new DateTime(0L);
            }
            // Data that is not a DateTime is always replaced, even when the field is empty.
            if (!(data is DateTime)) {
                data = temp;
                return;
            }
            if (DateTime.Compare(temp, Conversions.ToDate(data)) != 0) {
                data = temp;
            }
        }

        public override bool validate(ref string comment) {
            string formdata = formitem.Text.Trim();
            // Blank text counts as a valid empty date.
            if ((formdata ?? "") == "") return true;

            try {
                DateTime temp = DateTime.Parse(formdata);
                return true;
            }
            catch (Exception) {
                comment = Central.Instance.Translator()["Validate.Date"];
                return false;
            }
        }
    }
}
