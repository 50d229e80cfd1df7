/*
 * Carries the document that FormNode.CreateNode gives each created node, and sends creation errors
 * to the central error handler; both members can be overridden.
 */
using System;
using Evdavik.AppComposition.Markup;

namespace Evdavik.Nodes
{
    public class NodeCreator
    {
        public Evdavik.Documents.IDocument Doc { get; }
        public NodeCreator(Evdavik.Documents.IDocument doc)
        {
            Doc = doc;
        }

        virtual public void ReportError(AppNode a, Exception ex)
        {
            // The wrapping message names the AppNode's NodeType.
            Evdavik.Services._CentralServices.ErrorHandler(Central.Instance).ReportError(new InvalidOperationException("Error creating Node Type = " + a.NodeType, ex));
        }

        virtual public IErrorHandler ErrorHandler
        {
            get { return Evdavik.Services._CentralServices.ErrorHandler(Central.Instance); }
        }
    }
}
