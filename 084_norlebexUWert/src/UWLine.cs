/*
 * A display row for valuation breakdowns: the constructor clears every field, then sets the label
 * and value, sets numberstyle.val, and leaves NanSymbol and style null.
 */
using teldarel.data;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Collections;
using Evdavik.Documents;
using Evdavik.Formatting;
namespace norlebex.UWert
{
    public struct UWLine
    {
        public string Label;
        public double value;
        public numberstyle numberstyle;
        public string NanSymbol;
        public string style;

        public UWLine(string label, double value)
        {
            this = default(UWLine);
            this.Label = label;
            this.value = value;
            this.numberstyle = numberstyle.val;
        }


    }
}
