/*
 * Pairs a DoubleBox with a unit label and exposes one double Value, read and written through the
 * box either as a plain double or through its percent methods. The Scaling mode picks between
 * these on every access. In Auto mode the choice follows the current unit text. FormatString is
 * handed to the box on each write, and ErrorProvider forwards to the box's own provider.
 */
using Evdavik.BaseData;
using System;
using System.Windows.Forms;

namespace Dravonix
{
    public partial class DoubleUnitControl : UserControl
    {
        public DoubleUnitControl()
        {
            InitializeComponent();
        }

        public string Unit
        {
            get
            {
                return this.m_Unit.Text;
            }
            set
            {
                this.m_Unit.Text = value;
            }
        }

        string m_format;
        public string FormatString
        {
            get { return this.m_format; }
            set { this.m_format = value; }
        }

        public Double Value
        {
            get
            {
                Double d;
                if (this.ScalePercent) this.m_Number.GetPercentValue(out d);
                else this.m_Number.GetDoubleValue(out d);
                return d;
            }
            set
            {
                // The format is passed as is, so it stays null until FormatString is assigned.
                if (this.ScalePercent) this.m_Number.SetPercentValue(value, m_format);
                else this.m_Number.SetDoubleValue(value, m_format);
            }
        }
        public void GetValue(out Double value)
        {
            value = this.Value;
        }
        public void SetValue(Double value)
        {
            this.Value = value;
        }
        public enum ScaleMode {Auto, NoScale,Percent}
        /// <summary>
        /// Defaults to Auto, the first enum member, so with the designer's unit "%" a new control
        /// uses percent conversion.
        /// </summary>
        ScaleMode m_scaling;
        public ScaleMode Scaling
        {
            get
            {
                return this.m_scaling;
            }
            set
            {
                this.m_scaling = value;
            }
        }
        bool ScalePercent
        {
            get
            {
                if (this.m_scaling == ScaleMode.Percent) return true;
                // Auto matches the label text exactly: "%" selects percent, while " %" or
                // "Prozent" read as plain doubles; changing Unit only affects later reads and
                // writes, not the text already shown.
                if (this.m_scaling == ScaleMode.Auto && this.m_Unit.Text == "%")
                    return true;
                return false;
            }
        }
        public ErrorProvider ErrorProvider
        {
            get
            {
                return this.m_Number.ErrorProvider;
            }
            set
            {
                this.m_Number.ErrorProvider = value;
            }
        }
    }
}
