/*
 * Works like TransferEmptyDouble but stores the field as a float. Display accepts double, float or
 * string data, and FormToData always writes a Single.
 */
using System;
using System.Globalization;
using System.Windows.Forms;

namespace Evdavik.TransferItems {
    public class TransferEmptySingle : TransferDouble {
        public TransferEmptySingle(Control formitem, object container, string dataitem, Formatting.INumberConvertible<double> formatstring = null, double? MinValue = null, double? MaxValue = null) : base(formitem, container, dataitem, formatstring, false, MinValue, MaxValue) {
        }

        public override void DataToForm() {
            if (!(data is Double) & !(data is Single)) {
                try {
                    double temp = formatstring.Parse(data.ToString());
                    formitem.Text = formatstring.Format(temp, false);
                }
                catch (Exception) {
                    formitem.Text = (string)data;
                }
            } else {
                // The data may hold either a Double or a Single.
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
            // Blank or unparseable text becomes 0.
            if ((formdata ?? "") == "")
                temp = 0.0d;
            else if (!double.TryParse(formdata, NumberStyles.Any, null, out temp))
                temp = 0.0d;

            double olddata = 0d;
            // String data is parsed to get the old value; double data then overrides it.
            if (!double.TryParse(data as string, NumberStyles.Any, null, out olddata))
                olddata = 0d;
            // An old Single value is compared at Single precision below.
            if (data is Double) {
                olddata = (double)data;
            }

            // With float data, both sides are cast to float, so text that rounds to the stored
            // float leaves the data unchanged. Otherwise the double comparison is used. Either way
            // the stored value is a Single, e.g. the text "0.1" replacing double data 0 stores
            // 0.1f.
            if (data is Single ? (Single)temp != (Single)data : temp != olddata) data = (Single)temp;
        }

        public override bool validate(ref string comment) {
            if ((formitem.Text.Trim() ?? "") != "")
                return base.validate(ref comment);
            else
                return true;
        }
    }
}
