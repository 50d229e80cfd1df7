/*
 * Registers the correlation options page and builds its creator, which shares the result-list
 * generator of the result page's creator. CreateOptionsCreator requires a ResultPageCreator among
 * the other creators, so the result page's creator must exist first. The control then edits the
 * document's stored correlation request or a new one.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
using Evdavik.Services;
using Evdavik.BasicApp;

namespace norlebex.Risiken
{

    [Evdavik.Infrastructure.Attributes.OptionsPageAttribute("CorrelationRequests", "Korrelationsmessung")]
    public class CorrelationPageDefinition : OptionsPageDefinition
    {  

        public CorrelationPageDefinition() :
                base("CorrelationRequests", "Corr.Page")
        {
        }

        public override System.Windows.Forms.UserControl CreatePage(IFormOptions form, IDocument doc)
        {
            // Pages are built through the creator returned by CreateOptionsCreator, not through
            // this method.
            throw new NotSupportedException("Use CreateOptionsCreator().CreatePage");

        }

        public override IOptionsCreator CreateOptionsCreator(IDocument doc, IEnumerable<IOptionsCreator> otherCreator)
        {
            // Only the first ResultPageCreator found is used, so both pages read the same
            // generated result list.
            var respage = otherCreator.OfType<ResultPageCreator>().FirstOrDefault();
            if(respage!=null)
                return new CorrPageCreator(respage.resultlistgenerator);
            else
                throw new InvalidOperationException("correlation page without result page not supported");

        }
    }

    public class CorrPageCreator : IOptionsCreator
    {
        public readonly SupportedResultListGenerator resultlistgenerator;
        public CorrPageCreator(SupportedResultListGenerator srl)
        {
            this.resultlistgenerator = srl;
        }
        public string Text
        {
            get
            {
                return ("Corr.Page");
            }
        }

        public System.Windows.Forms.Control CreateControl(IFormOptions form, IDocument doc)
        {
            CorrelationRequest cr;
            // Without a correlation member in the document, the page starts from a new, empty
            // request.
            if (doc.Member.ContainsKey(SimResult.Correlation.ID))
                cr = doc.CorrelationRequest();
            else
                cr = new CorrelationRequest();
            return new CorrelationPage(doc, 
                                            form,
                                            cr,
                                            Text,
                                            resultlistgenerator);

        }
    }


}
