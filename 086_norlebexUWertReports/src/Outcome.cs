// The line contract of the outcome report sections and the flags of a catalogue entry.
using System;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.TimeSeries;

namespace norlebex.UWert.Reports
{
    /// <summary>One row of an outcome report section (value line or header).</summary>
    public interface IOutcomeLine
    {
        void FillRow(TableRow row, XmlDocFlowParser parser, INumberFormat<double> format);
    }

    /// <summary>How label, symbol and value of a catalogue entry are shown: "formula" = parsed as formula markup, "format" = used as format string for the values.</summary>
    [Flags]
    public enum OutcomeFlags
    {
        none = 0,
        labelformula = 1, labelformat = 2,
        symbolformula = 4, symbolformat = 8,
        valueformula = 16, valueformat = 32
    }
}

namespace norlebex.UWert.Reports
{
    /// <summary>A report part that takes the valuation document and the mix it shows (BewertungsReport passes them on).</summary>
    public interface IRenderUW
    {
        void SetData(UWDocument uw, int mix);
    }
}
