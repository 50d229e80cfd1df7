/*
 * Read-only byte sequence with indexed access, a length and a VectorScale.
 */
namespace Evdavik.DropZone.Results
{
    public interface ISimulatedData
    {
        byte this[int index] { get; }
        int Length { get; }
        VectorScale Scale { get;  }
    }
}
