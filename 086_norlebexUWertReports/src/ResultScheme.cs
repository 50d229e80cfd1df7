/*
 * Defines the row shown in the results grid: one numeric company value plus seven text fields that
 * name the parameter combination behind it, and a binding list of those rows that reports sorting
 * support.
 */
using System.ComponentModel;

namespace norlebex.UWert.Reports
{
    public class ResultLine
    {
        public double Unternehmenswert { get; set; }
        public string WACCTyp { get; set; }
        public string PDAnpassen { get; set; }
        public string Risikomass { get; set; }
        public string Ergebnisbezug { get; set; }
        public string Risikobezug { get; set; }
        public string blockwise { get; set; }
        public string usepensionskosten { get; set; }

    }
    public class ResultList : BindingList<ResultLine>
    {
        protected override bool SupportsSortingCore  { get { return true; } }
        protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
        {
        }
    }
}
