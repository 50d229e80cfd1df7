namespace Evdavik.DropZone
{
    /// <summary>
    /// A Target that can only accept values one by one.
    /// </summary>
    public interface IValueTarget<T> :  ITarget
    {
        void PushRegular(T newValue);
        IValueTarget<T>[] Elements { get; }
        ILoopValue<T> AsLoopValue { get; }
    }

}
