/*
 * Same members as Evdavik.DropZone.IResultItem, but a separate type in Shared.
 */
namespace Evdavik.DropZone.Shared
{
    public interface IResultItem
    {
        IResultName ResultName { get;}

        void ProduceResult(ResultParam param);
    }

}
