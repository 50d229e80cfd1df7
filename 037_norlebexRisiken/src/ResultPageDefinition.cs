/*
 * Registers the simulation results options page and builds its creator around a
 * SupportedResultListGenerator. If a correlation page creator exists, its generator is reused;
 * otherwise a new one is made from the document and run on a thread-pool thread. The page control
 * takes its quantiles from the document or a central catalog, and pulls the result list only when
 * asked, through GetResultList.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Linq;


using Evdavik.BasicApp;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Services;
using Evdavik.Aggr;
using Evdavik.Infrastructure;
using Evdavik.Framework.Simulation;
using Evdavik.Sim;

namespace norlebex.Risiken
{

    [Evdavik.Infrastructure.Attributes.OptionsPageAttribute("SimResults", "Simulationsergebnisse")]
    public class ResultPageDefinition : OptionsPageDefinition
    {  

        public ResultPageDefinition() :
                base("SimResults", "Results.Page")
        {
        }
        public override System.Windows.Forms.UserControl CreatePage(IFormOptions form, IDocument doc)
        {
            throw new NotSupportedException("Use CreateOptionsCreator().CreatePage");

        }

        public override IOptionsCreator CreateOptionsCreator(IDocument doc, IEnumerable<IOptionsCreator> otherCreator)
        {
            // Reusing the correlation creator's generator keeps both pages on one result list
            // instead of generating it twice.
            var corrpage = otherCreator.OfType<CorrPageCreator>().FirstOrDefault();

            if (corrpage != null)
                return new ResultPageCreator(corrpage.resultlistgenerator);
            else
                return new ResultPageCreator(doc);
        }



    }

    public class ResultPageCreator : IOptionsCreator
    {

        
        public readonly SupportedResultListGenerator resultlistgenerator;

        public ResultPageCreator(IDocument doc)
        {
            resultlistgenerator = new SupportedResultListGenerator(doc);
            // Run starts in the background, so the result list may not exist yet when the
            // constructor returns.
            ThreadPool.QueueUserWorkItem(resultlistgenerator.Run);
        }

        public ResultPageCreator(SupportedResultListGenerator srl)
        {
            this.resultlistgenerator = srl;
        }

        public string Text
        {
            get
            {
                return ("Results.Page");
            }
        }

        public System.Windows.Forms.Control CreateControl(IFormOptions form, IDocument doc)
        {
            QuantilCollection sq;
            // A quantile request stored in the document takes precedence over the global
            // QuantilManager.
            if (doc.Member.ContainsKey(ResultsExtension.Request.ID))
                sq = doc.Get<QuantilManager>(ResultsExtension.Request).List;
            else
                sq = Evdavik.Central.Instance.Get<QuantilManager>(Catalogs.QuantilManager).List;

            return new ResultPage(form, sq, "Results.Page", GetResultList);


        }

        private IEnumerable<IDisplayPosition> GetResultList()
        {
            // A null ResultList is reported as an error, with the generator's stored exception as
            // the inner exception.
            return resultlistgenerator.ResultList ?? throw new InvalidOperationException("check simulation for errors", resultlistgenerator.Exception);

        }

    

    }
}
