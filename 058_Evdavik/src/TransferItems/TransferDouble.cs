/*
 * Binds a text control to a double data member, using a number formatter both to display and to
 * parse. Optional checks require the value to be non-negative and within a range. A formatter
 * given to the instance takes precedence; otherwise the static DefaultFormatString shared by all
 * instances is used.
 */
using Evdavik.Formatting;
using Evdavik.Services;
using System;
using System.Windows.Forms;

namespace Evdavik.TransferItems {
    public class TransferDouble : TransferItem {
        public static INumberConvertible<double> DefaultFormatString {
            get;
            set;
        }
        /// <summary>
        /// Whenever no formatter was passed in, this returns DefaultFormatString, so that static
        /// must be set before such a field is shown or read.
        /// </summary>
        public INumberConvertible<double> formatstring {
            get {
                if (_formatstring == null)
                    return DefaultFormatString;
                else
                    return _formatstring;
            }
            set => _formatstring = value;
        }
        private INumberConvertible<double> _formatstring;

        protected bool allownegative;
        protected double? MinValue;
        protected double? MaxValue;

        public TransferDouble(Control formitem, object container, string dataitem, INumberConvertible<double> formatstring = null, bool allownegative = false, double? MinValue = null, double? MaxValue = null) : base(formitem, container, dataitem) {
            // A currency formatter that carries a unit is replaced by its NoText form before it is
            // stored.
            if (formatstring is teldarel.common.currency bc) {
                if (!string.IsNullOrEmpty(bc.unit))
                    formatstring = bc.NoText();
            }
            _formatstring = formatstring;
            this.allownegative = allownegative;
            this.MinValue = MinValue;
            this.MaxValue = MaxValue;
        }

        public override void DataToForm() {
            // The data must be a boxed double; an int or string here makes the cast throw.
            formitem.Text = formatstring.Format((double)data, false);
        }

        public override void FormToData() {
            // Read-only or disabled fields never write back. Text the formatter cannot parse is
            // ignored, and the data keeps its old value.
            if (!m_readonly & !Disabled) {
                try {
                    double temp = formatstring.Parse(formitem.Text.Trim());
                    // Data is assigned only when the parsed value differs, so unchanged text
                    // leaves it untouched.
                    if (temp != (double)data) data = temp;
                }
                catch (Exception) {
                }
            }
        }

        public override bool validate(ref string comment) {
            double formdata;
            checked {
                try {
                    formdata = formatstring.Parse(formitem.Text.Trim());
                }
                catch (Exception) {
                    comment = Central.Instance.Translator()["Validate.Number"] + " " + formitem.Text;
                    return false;
                }
                // Checks run in order and stop at the first failure. With allownegative false,
                // MinValue 5 and the text "-1", the negative message is reported rather than the
                // minimum.
                if (formdata < 0 & !allownegative) {
                    comment = Central.Instance.Translator()["Validate.Negative"];
                    return false;
                }
                if (MinValue.HasValue && formdata < MinValue) {
                    comment = $"Zahl muss >= {MinValue.Value} sein";
                    return false;
                }
                if (MaxValue.HasValue && formdata > MaxValue) {
                    comment = $"Zahl muss <= {MaxValue.Value} sein";
                    return false;
                }

                return true;
            }
        }
    }
}
