/*
 * A text cell editor built on an editable combo box: strings are converted to and from the cell's
 * value type with a TypeConverter. The setter records the incoming value, and the getter returns
 * it when the typed text cannot be converted.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using Evdavik.Services;

namespace Evdavik.Elements.Table
{
    public class TextDropDownEdit : ComboBox, ITableEdit
    {
        /// <summary>
        /// (-1, -1) marks that no cell is being edited yet.
        /// </summary>
        public Point EditedCell { get; set; } = new Point(-1, -1);
        protected Type m_type;
        //for undo
        protected object oldValue;

        protected TextDropDownEdit()
        {
            m_type = typeof(string);
        }

        public TextDropDownEdit(string[] values)
            : base()
        {
            // A null list leaves the drop-down empty but still editable.
            if (values != null)
                this.Items.AddRange(values);
            // DropDown style lets the user type free text as well as pick from the list.
            this.DropDownStyle = ComboBoxStyle.DropDown;
            m_type = typeof(string);
        }

        #region ITableEdit Members

        public char ActivatedByTyping { get; set; }

        public Control Control
        {
            get { return this; }
        }
        protected override bool IsInputKey(Keys keyData)
        {
            // Returning false for Escape, Return, PageUp, PageDown, the arrow keys, Home and End
            // keeps the combo box from taking them as input, so they reach normal command-key
            // processing instead.
            if (keyData == Keys.Escape ||
                keyData == Keys.Return ||
                keyData == Keys.Prior ||
                keyData == Keys.Next ||
                keyData == Keys.Up ||
                keyData == Keys.Down ||
                keyData == Keys.End ||
                keyData == Keys.Home)
                return false;
            return base.IsInputKey(keyData);
        }

        public virtual object CellValue
        {
            get
            {
                try
                {
                    // Typed text is parsed into m_type; with m_type string this is the text
                    // itself.
                    return TypeDescriptor.GetConverter(m_type).ConvertFrom(this.Text);
                }
                catch (Exception ex)
                {
                    _CentralServices.ErrorHandler((ICentralServiceProvider)Central.Instance).ReportError(ex);
                    // On a failed parse the error is reported and the last value given to the
                    // setter is returned, so bad input falls back to the prior value.
                    return oldValue;
                }
            }
            set
            {
                oldValue = value;
                try
                {
                    TypeConverter conv = TypeDescriptor.GetConverter(m_type);
                    this.Text = (string)conv.ConvertTo(value, typeof(string));
                }
                catch (Exception)
                {
                    // A value that cannot be shown as a string displays the fixed placeholder text
                    // instead of throwing.
                    this.Text = "#STR";
                }
            }
        }
        #endregion

    }
}
