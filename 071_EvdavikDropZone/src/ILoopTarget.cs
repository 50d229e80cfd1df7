namespace Evdavik.DropZone
{
    /// <summary>
    /// Target that can handle additional Loop Values
    /// </summary>
    public interface ILoopTarget<T> : ILoopValue<T>
    {
        /// <summary>
        /// Sets or marks as aborted the value of one loop.
        /// </summary>
        void SetValue(int loop, T value);
        void SetAbortedValue(int loop);
    }
}
