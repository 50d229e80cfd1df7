/*
 * Result item adding aborted pushes, required and extra invocations, and a memory estimate;
 * TargetInvocation flags combine, and ByValue is zero.
 */
namespace Evdavik.DropZone
{
    public interface ITarget : IResultItem
    {
        void PushAborted();
        TargetInvocation RequiredInvocation {get;}
        void ExtraInvocation(TargetInvocation action);
        long MemoryEstimation(bool actual,int loops);
    }

    [System.Flags]
    public enum TargetInvocation
    {
        ByValue=0,
        BeforeSequence=1,
        AfterSequence=2,
    }

}
