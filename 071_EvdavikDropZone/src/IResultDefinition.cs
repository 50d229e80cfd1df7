/*
 * Pairs a result field with a constant value and computation flags.
 */
namespace Evdavik.DropZone
{
    public interface IResultDefinition<T> 
    {
        IResultField<T> Field { get;}
        T Constant { get; }
        ResultComputation Computation { get; }
    }
}
