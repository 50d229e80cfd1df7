/*
 * Binds a text control to an integer data member. validate can also require a non-negative value
 * and a range.
 */
using System;
using System.Globalization;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using Evdavik.Services;

namespace Evdavik.TransferItems
{
    public class TransferInt : TransferItem
    {
        protected bool allownegative;
        protected int? MinValue;
        protected int? MaxValue;

        public TransferInt(Control formitem, object container, string dataitem, bool allownegative = false, int? MinValue = null, int? MaxValue = null) : base(formitem, container, dataitem)
        {
            this.allownegative = allownegative;
            this.MinValue = MinValue;
            this.MaxValue = MaxValue;
        }

        public override void DataToForm()
        {
            // Data of any type is shown through its ToString.
            formitem.Text = data.ToString();
        }

        public override void FormToData()
        {
            int temp;
            // Read-only or disabled fields are skipped, and text that does not parse leaves the
            // data as it was. NumberStyles.Any accepts thousands separators, currency symbols and
            // parentheses, e.g. "(5)" parses as -5.
            if (!m_readonly & !Disabled && int.TryParse(formitem.Text.Trim(), NumberStyles.Any, null, out temp))
            {
                if (temp != Conversions.ToInteger(data))
                    data = temp;
            }
        }

        public override bool validate(ref string comment)
        {
            int formdata = 0;
            checked
            {
                try
                {
                    // NumberStyles.Number is narrower than the Any used by FormToData, so "(5)" or
                    // a currency symbol fails here.
                    formdata = int.Parse(formitem.Text.Trim(), NumberStyles.Number, null);
                }
                catch (Exception)
                {
                    comment = Central.Instance.Translator()["Validate.Number"] + " " + formitem.Text;
                    return false;
                }
                if (formdata < 0 & !allownegative)
                {
                    comment = Central.Instance.Translator()["Validate.Negative"];
                    return false;
                }
                if (MinValue.HasValue && formdata < MinValue)
                {
                    comment = $"Zahl muss >= {MinValue} sein";
                    return false;
                }
                if (MaxValue.HasValue && formdata > MaxValue)
                {
                    comment = $"Zahl muss <= {MaxValue} sein";
                    return false;
                }
                // A value that passes every check is written straight into data. validate
                // therefore updates the data too, without the change comparison FormToData uses.
                data = formdata;
                return true;
            }
        }
    }
}
