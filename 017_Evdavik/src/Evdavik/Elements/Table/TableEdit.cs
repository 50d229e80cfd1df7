/*
 * Text-box editors for table cells that convert between a typed value and its displayed text.
 * TableEdit uses the TypeConverter registered for its supported type. ConvertibleEdit delegates to
 * an IConvertibleType<T>, such as UniversalConvertible or the percent converters. PercentEdit
 * scales by 100 itself. Each editor remembers the last value assigned to CellValue; if the current
 * text cannot be parsed, it reports the error and returns that value, and a value that cannot be
 * shown becomes a marker text.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using Evdavik.Services;
using Evdavik.Formatting;

namespace Evdavik.Elements.Table
{
    public class TableEdit : TextBox, ITableEdit
    {
        /// <summary>
        /// Starts at (-1, -1), outside any non-negative cell index.
        /// </summary>
        public Point EditedCell { get; set; } = new Point(-1, -1);
        protected Type m_type;
        protected object oldValue;
        public TableEdit(Type supportedType)
        {
            if (supportedType == null) throw new ArgumentNullException("supportedType");
            m_type = supportedType;
        }
        public Type SupportedType { get { return m_type; } }
        //needed for excel-like editing:
        public char ActivatedByTyping { get; set; }

        protected override bool IsInputKey(Keys keyData)
        {
            //we don't want the tableedit to use these keys, cause they should serve as navigation
            if (keyData == Keys.Escape || keyData == Keys.Return
                || keyData == Keys.PageDown || keyData == Keys.PageUp
                || keyData == Keys.Up || keyData == Keys.Down)
                return false;
            else
                return base.IsInputKey(keyData);
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            // When editing starts with a keystroke, that character replaces the old text and the
            // caret goes after it. Further typing then continues the entry instead of replacing a
            // selection.
            if (ActivatedByTyping != 0)
            {
                Text = ActivatedByTyping.ToString();
                SelectionLength = 0;
                SelectionStart = Text.Length;
            }
        }
        #region ITableEdit Members
        /// <summary>
        /// Reading parses Text with the type's converter. Any failure is reported and the last
        /// assigned value is returned, so a bad entry yields the previous value instead of an
        /// exception.
        /// </summary>
        public virtual object CellValue
        {
            get
            {
                try
                {
                    return TypeDescriptor.GetConverter(m_type).ConvertFrom(this.Text);
                }
                catch (Exception ex)
                {
                    //include, so all typeexceptions(..) are handled
                    _CentralServices.ErrorHandler(Central.Instance).ReportError(ex);
                    //return default value
                    return oldValue;
                }
            }
            set
            {
                // Stored before converting, so the getter falls back to this value even when it
                // cannot be displayed.
                oldValue = value;
                try
                {
                    //use converter for Text
                    TypeConverter tc = TypeDescriptor.GetConverter(m_type);
                    this.Text = (string)tc.ConvertTo(value, typeof(string));
                }
                catch (Exception)
                {
                    //could not convert - so use default text
                    this.Text = "#STR";
                }
            }
        }
        public Control Control { get { return this; } }
        #endregion
    }
    public class UniversalConvertible<T> : IConvertibleType<T>
    {
        private readonly TypeConverter m_tc;
        /// <summary>
        /// The converter is looked up once and reused by Format and Parse. Conversion errors
        /// propagate to the caller, which in ConvertibleEdit is a catch block.
        /// </summary>
        public UniversalConvertible()
        {
            m_tc = TypeDescriptor.GetConverter(typeof(T));
            if(m_tc == null) throw new InvalidOperationException();
        }
        public string Format(T value)
        {
            return (string) m_tc.ConvertTo(value, typeof (string));
        }

        public T Parse(string text)
        {
            return (T) m_tc.ConvertFrom(text);
        }
    }
    public class ConvertibleEdit<T> : TableEdit
    {
        private readonly IConvertibleType<T> m_convertible;
        public ConvertibleEdit(IConvertibleType<T> convertible)
            :base(typeof(T))
        {
            m_convertible = convertible;
        }
        #region ITableEdit Members
        /// <summary>
        /// Same fallback scheme as TableEdit, but parsing and formatting go through the
        /// IConvertibleType passed to the constructor.
        /// </summary>
        public override object CellValue
        {
            get
            {
                try
                {
                    return m_convertible.Parse(this.Text);
                }
                catch (Exception ex)
                {
                    _CentralServices.ErrorHandler(Central.Instance).ReportError(ex);
                    return oldValue;
                }
            }
            set
            {
                oldValue = value;
                try
                {
                    //use converter for Text
                    T castvalue;
                    // Only a T, or null when T accepts null, is formatted. Anything else throws
                    // into the catch below and shows "#STR".
                    if (value is T)
                        castvalue = (T) value;
                    else if (value == null && default(T) == null)
                        castvalue = default(T);
                    else
                        throw new InvalidOperationException(string.Format("value is not of type {0}", typeof (T)));

                    Text = m_convertible.Format(castvalue);
                }
                catch (Exception)
                {
                    //could not convert - so use default text
                    Text = "#STR";
                }
            }
        }
        #endregion
    }
    public class PercentConvertible : IConvertibleType<double?>
    {
        public string Format(double? value)
        {
            // Multiplies by 100, so 0.25 gives "25". A null value stays null through the
            // multiplication and formats as an empty string.
            return (value * 100).ToString();
        }

        public double? Parse(string text)
        {
            // Empty text means no value, and "25" parses to 0.25. Text that double.Parse rejects
            // throws to the caller.
            if (text.Equals(string.Empty))
                return null;

            return (double.Parse(text) / 100);
        }
    }
    
    public class PercentConvertibleNonNullable : IConvertibleType<double>
    {
        public string Format(double value)
        {
            return (value*100).ToString();
        }

        public double Parse(string text)
        {
            // There is no empty case here: empty text throws like any other non-number.
            return (double.Parse(text) /100);
        }
    }
    
    [Obsolete("replace with Convertible<double> and PercentConvertible")]
    public class PercentEdit : TableEdit
    {
        public PercentEdit(Type supportedType)
            :base(supportedType)
        {}
        #region ITableEdit Members
        public override object CellValue
        {
            get
            {
                try
                {
                    // Empty text maps back to null, the inverse of the setter's null case.
                    if (Text.Equals(string.Empty))
                        return null;
                    
                    // E.g. "12.5" gives 0.125, which double's own converter then turns into the
                    // supported type.
                    double d = double.Parse(Text);
                    d = d / 100;
                    
                    //use converter
                    return TypeDescriptor.GetConverter(d).ConvertTo(d, m_type);
                }
                catch (Exception ex)
                {
                    //include, so all typeexceptions(..) are handled
                    _CentralServices.ErrorHandler(Central.Instance).ReportError(ex);
                    //return default value
                    return oldValue;
                }
            }
            set
            {
                oldValue = value;
                try
                {
                    // Null shows as empty text. Other values become a double times 100, so 0.125
                    // shows as "12.5"; any conversion failure shows "#PCT".
                    if (value == null)
                    {
                        Text = "";
                    }
                    else
                    {
                        //use converter to double value
                        double d = (double)TypeDescriptor.GetConverter(m_type).ConvertTo(value, typeof(double));
                        //extra cond
                        d = d * 100;
                        //use converter for Text
                        this.Text = d.ToString();
                    }
                }
                catch (Exception)
                {
                    //could not convert - so use default text
                    this.Text = "#PCT";
                }
            }
        }
        #endregion
    }
}
