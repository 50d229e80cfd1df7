/*
 * Contract for an item shown as a link with a title and tooltip, which OpenLink follows.
 */
namespace Evdavik.Nodes
{
    public interface IPageLink
    {
        string LinkTitle { get; }
        string LinkTooltip { get; }
        void OpenLink();
    }
}
