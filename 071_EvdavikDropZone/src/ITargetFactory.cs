/*
 * Builds result items from double or bool definitions, value targets from vectors, and exposes a
 * row definition.
 */
namespace Evdavik.DropZone
{
    public interface ITargetFactory
    {
        IResultItem Produce(IResultDefinition<double> def);
        IResultItem Produce(IResultDefinition<bool> r);
        IValueTarget<double>[] Produce(BufVector initial, ResultField r);
        IBufRowDefinition BufRowDefinition { get; }
    }
}
