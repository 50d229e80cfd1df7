/*
 * Exposes one boolean, Complied, for implementers to report.
 */
namespace Evdavik.DropZone
{
    public interface IConditionValue
    {
        bool Complied { get; }
    }
}
