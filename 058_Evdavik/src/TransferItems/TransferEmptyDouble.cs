/*
 * A variant of TransferDouble in which zero and blank mean the same. Zero data shows an empty
 * field, and an empty or unparseable field stores 0. Data may arrive as a double, a float or a
 * string, and validation applies only when the field is not blank.
 */
using System;
using System.Globalization;
using System.Windows.Forms;

namespace Evdavik.TransferItems {
    public class TransferEmptyDouble : TransferDouble {
        public TransferEmptyDouble(Control formitem, object container, string dataitem, Formatting.INumberConvertible<double> formatstring = null, double? MinValue = null, double? MaxValue = null) : base(formitem, container, dataitem, formatstring, false, MinValue, MaxValue) {
        }

        public override void DataToForm() {
            // Data that is not a number, such as a string, is parsed with the formatter and shown
            // again in its format. If parsing fails, the raw value is shown, and the cast requires
            // it to be a string.
            if (!(data is Double) & !(data is Single)) {
                try {
                    double temp = formatstring.Parse(data.ToString());
                    formitem.Text = formatstring.Format(temp, false);
                }
                catch (Exception) {
                    formitem.Text = (string)data;
                }
            } else {
                if (Convert.ToDouble(data) != 0d) {
                    formitem.Text = formatstring.Format(Convert.ToDouble(data), false);
                } else {
                    formitem.Text = "";
                }
            }
        }

        public override void FormToData() {
            double temp;
            string formdata = formitem.Text.Trim();
            if ((formdata ?? "") == "")
                temp = 0.0d;
            else if (!double.TryParse(formdata, NumberStyles.Any, null, out temp))
                temp = 0.0d;

            double olddata = 0d;
            // The old value is taken from string data or a double. Any other type counts as 0, so
            // an old float 2.5 is compared as 0.
            if (!double.TryParse(data as string, NumberStyles.Any, null, out olddata))
                olddata = 0d;
            if (data is Double) {
                olddata = (double)data;
            }

            if (temp != olddata) data = temp;
        }

        public override bool validate(ref string comment) {
            if ((formitem.Text.Trim() ?? "") != "")
                return base.validate(ref comment);
            else
                return true;
        }
    }
}
