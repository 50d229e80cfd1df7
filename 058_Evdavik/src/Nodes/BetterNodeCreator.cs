/*
 * Collects node-creation errors in a list instead of raising them, then reports them all at once
 * through the central error handler. The class acts as its own IErrorHandler, so errors reported
 * with a node and errors reported without one land in the same list. Node errors are wrapped so
 * that their message names the node type.
 */
using Evdavik.AppComposition.Markup;
using Evdavik.Documents;
using Evdavik.Services;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Nodes
{
    public class BetterNodeCreator : NodeCreator, IErrorHandler
    {
        private readonly List<Exception> errors;

        public BetterNodeCreator(IDocument doc) : base(doc) => errors = new List<Exception>();

        public bool HasErrors => errors.Count > 0;

        public override void ReportError(AppNode a, Exception ex) => errors.Add(new InvalidOperationException($"Error creating Node Type = {a.NodeType}", ex));


        public void ShowError()
        {
            if (errors.Count != 1)
            {
                // A count other than one, including zero, becomes a single exception whose message
                // joins each error's message with its inner exception's message.
                var ms = string.Join("\r\n", errors.Select(x => x.Message + Environment.NewLine + x.InnerException?.Message));
                _CentralServices.ErrorHandler(Central.Instance).ReportError(new InvalidOperationException(ms));
            }
            else _CentralServices.ErrorHandler(Central.Instance).ReportError(errors[0]);

        }

        public void ReportError(Exception ex) => errors.Add(ex);

        public override IErrorHandler ErrorHandler => this;
    }
}
