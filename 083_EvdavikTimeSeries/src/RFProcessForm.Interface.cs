/*
 * Adds parameter controls to a form, either as a single value or as a vector starting at a given
 * year.
 */
using Evdavik.Documents;
// using Evdavik.Summary;
using System.Windows.Forms;

namespace Evdavik.TimeSeries
{
    public interface IProcessForm
    {
        void AddSingle(RFParamControl control);
        void AddVector(RFParamControl control, int StartYear);
    }
}
