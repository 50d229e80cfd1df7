/*
 * Exposes a variable count and an IResultName for each index.
 */
namespace Evdavik.DropZone
{
    public interface IBufRowDefinition
    {
        int VariableCount { get;}
        IResultName this[int index] { get;}
    }
}
