using System;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using Evdavik.Services;

namespace Evdavik.TransferItems {
    /// <summary>
    /// Date shown as text; the text must parse as a date.
    /// </summary>
    public class TransferDate : TransferItem {
        public TransferDate(Control formitem, object container, string dataitem) : base(formitem, container, dataitem) {
        }

        public override void DataToForm() {
            // A picker takes the date as .NET's picker parses its text (no date shows now); Mono's
            // picker parses text only in its display format and throws on a stored date.
            if (formitem is DateTimePicker)
                ((DateTimePicker)formitem).Value = string.IsNullOrEmpty(Conversions.ToString(data)) ? DateTime.Now : DateTime.Parse(Conversions.ToString(data));
            else
                formitem.Text = Conversions.ToString(data);
        }

        public override void FormToData() {
            // Throws FormatException on an empty or invalid text; validate should pass first.
            DateTime temp = DateTime.Parse(formitem.Text.Trim());
            // Compares text forms, so a date that only differs below the shown precision does not
            // count as a change.
            if ((Conversions.ToString(temp) ?? "") != (Conversions.ToString(data) ?? ""))
                data = temp;
        }

        public override bool validate(ref string comment) {
            string formdata = formitem.Text.Trim();
            try {
                DateTime temp = DateTime.Parse(formdata);
                return true;
            }
            catch (Exception) {
                // The comment is set only when parsing fails.
                comment = Central.Instance.Translator()["Validate.Date"];
                return false;
            }
        }
    }
}
