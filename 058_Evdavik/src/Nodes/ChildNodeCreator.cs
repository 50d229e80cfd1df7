/*
 * Creates nodes against a document and forwards each node error to the owning creator, so nested
 * creation reports wherever the owner collects errors.
 */
using Evdavik.AppComposition.Markup;
using Evdavik.Documents;
using Evdavik.Services;
using System;

namespace Evdavik.Nodes
{
    public class ChildNodeCreator : NodeCreator
    {
        private readonly NodeCreator Parent;
        public ChildNodeCreator(IDocument doc, NodeCreator owner) : base(doc)
        {
            // A missing owner fails here rather than at the first forwarded error.
            if (owner == null)
                throw new ArgumentNullException("ChildNodeCreator.owner");
            Parent = owner;
        }

        public override void ReportError(AppNode a, Exception ex) => Parent.ReportError(a, ex);
    }
}
