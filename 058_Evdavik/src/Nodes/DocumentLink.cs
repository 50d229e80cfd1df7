/*
 * Page link that shows a fixed title and tooltip and, when followed, passes its stored target to
 * DocumentLinkItemHandler.OpenDocument. The tooltip defaults to empty.
 */
using Evdavik.BaseCtrl;

namespace Evdavik.Nodes
{
    public class DocumentLink : IPageLink
    {
        protected string target;
        protected string title;
        protected string tooltip;

        public string LinkTitle
        {
            get { return title; }
        }
        public string LinkTooltip
        {
            get { return tooltip; }
        }

        public DocumentLink(string target, string title, string tooltip = "")
        {
            this.target = target;
            this.title = title;
            this.tooltip = tooltip;
        }

        public void OpenLink() => DocumentLinkItemHandler.OpenDocument(target);

    }
}
