/*
 * Accepts a regular value or an aborted mark for a given loop index.
 */
namespace Evdavik.DropZone.Shared
{
    public interface ISharedValueTarget<T> 
    {
        void PushRegular(T value,int loop);
        void PushAborted(int loop);
    }
}
