/*
 * Describes one process parameter: its name, label markup, value type, periodicity, default,
 * allowed range, first period and which periods may be edited. Setting labelhtml also parses the
 * label into a layout document.
 */
using Evdavik.FlowLayoutDoc;
using System.Diagnostics;

namespace Evdavik.TimeSeries
{
    [DebuggerDisplay("RFParameter = {name}")]
    public sealed class RFParameter
    {
        public string name;
        private string m_html;

        public ParamType paramtype;
        public ParamPeriodicity periodicity;
        public double DefaultValue;
        public double MinValue;
        public double MaxValue;
        public int StartPeriod;
        public editable EditablePeriods;

        private FlowLayoutDocument m_labeldoc;

        /// <summary>
        /// Starts as a Double parameter with value 0 and the full double range, so no limit applies
        /// until MinValue or MaxValue is set.
        /// </summary>
        public RFParameter()
        {
            this.paramtype = ParamType.Double;
            this.DefaultValue = 0;
            this.MinValue = double.MinValue;
            this.MaxValue = double.MaxValue;
        }

        public bool Equals(RFParameter other)
        {
            // Compares every field except the parsed label document; other must not be null, since
            // its members are read directly.
            return this.name == other.name
                && this.m_html == other.labelhtml
                && this.paramtype == other.paramtype
                && this.periodicity == other.periodicity
                && this.DefaultValue == other.DefaultValue
                && this.MinValue == other.MinValue
                && this.MaxValue == other.MaxValue
                && this.StartPeriod == other.StartPeriod
                && this.EditablePeriods == other.EditablePeriods;
        }

        public bool Editable(int year)
        {
            // Negative years check the negative flag and years from 0 up check the positive flag,
            // e.g. Editable(-1) is true under editable.negative.
            if (year < 0)
                return EditablePeriods.HasFlag(editable.negative);
            else
                return EditablePeriods.HasFlag(editable.positive);
        }

        public string labelhtml
        {
            get
            {
                return m_html;
            }
            set
            {
                m_html = value; m_labeldoc = TSSetup.Parser.Parse(value);
            }
        }

        public FlowLayoutDocument labeldoc => this.m_labeldoc;
    }
}
