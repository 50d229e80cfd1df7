/*
 * One field of the risk matrix shown as a selectable option. IsAll marks the entry standing for
 * every field, and IsSelected is its only state that can change.
 */
namespace norlebex.Risiken.RisikoMatrix
{
    public class RisikoFeldViewModel
    {
        public RisikoFeldViewModel(string label, int order, bool isAll)
        {
            Label = label;
            SortOrder = order;
            IsAll = isAll;
        }

        public string Label { get; private set; }
        public int SortOrder { get; private set; }
        public bool IsAll { get; private set; }
        public bool IsSelected { get; set; }
    }
}
