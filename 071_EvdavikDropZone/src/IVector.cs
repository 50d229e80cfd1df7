/*
 * Exposes a data array and whether it is sorted.
 */
namespace Evdavik.DropZone
{
    public interface IVector<T>
    {
        T[] data { get; }
        bool IsSorted { get; }
    }
}
