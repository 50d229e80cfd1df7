/*
 * Base for per-thread sample buffers that copy their values into a vector.
 */
namespace Evdavik.DropZone.Shared
{
    public abstract class FullItemShared
    {
        public abstract int CopyTo(BufVector vector, int StartIndex);
    }
}
