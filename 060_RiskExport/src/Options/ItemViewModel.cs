/*
 * A mutable holder that pairs a display label and a selection flag with a value of type T.
 */
namespace RiskExport.Options
{
    internal class ItemViewModel<T>
    {
        public string Label { get; set; }

        public bool IsSelected { get; set; }

        public T Value { get; set; }
    }
}
