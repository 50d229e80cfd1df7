/*
 * Gives a value per loop index, fills vectors, and carries a name.
 */
namespace Evdavik.DropZone
{
    public interface ILoopValue<T> 
    {
        T GetValue(int loop);
        void GetVector(IVector<T> vector);
        IResultName Name { get; }
    }
}
