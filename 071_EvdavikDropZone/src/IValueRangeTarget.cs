namespace Evdavik.DropZone
{
    /// <summary>
    /// Target that can update ranges of values
    /// </summary>
    public interface IValueRangeTarget<T> : IValueTarget<T>
    {
        /// <summary>
        /// Pushes nCount copies of one value at once.
        /// </summary>
        void PushRegular(int nCount, T repeatedValue);
        void PushRegular(T[] values);
        void PushAborted(int nCount);
    }
}
