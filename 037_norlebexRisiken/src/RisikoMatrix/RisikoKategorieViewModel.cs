/*
 * A risk category with a label, sort position and "all" flag, holding its fields. The selection
 * view model can toggle it through IsSelected.
 */
namespace norlebex.Risiken.RisikoMatrix
{
    public class RisikoKategorieViewModel
    {
        public RisikoKategorieViewModel(string label, int order, bool isAll)
        {
            Label = label;
            SortOrder = order;
            IsAll = isAll;
            // Starts as an empty array rather than null, so Felder can be enumerated before it is
            // assigned.
            Felder = new RisikoFeldViewModel[0];
        }

        public string Label { get; private set; }
        public int SortOrder { get; private set; }
        public bool IsAll { get; private set; }
        public bool IsSelected { get; set; }
        public RisikoFeldViewModel[] Felder { get; set; }
    }
}
