using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Aggr.Tools;
using Evdavik.Documents;
using Evdavik.Framework.Simulation;
using Evdavik.Services;

namespace norlebex.Risiken
{
    /// <summary>
    /// Lists the positions the simulation can give results for (the members of the simulation
    /// template that allow results), for the result and correlation pages. Run may be called on a
    /// pool thread; ResultList stays null and Exception is set when it fails.
    /// </summary>
    public class SupportedResultListGenerator
    {
        protected readonly IDocument m_doc;

        public SupportedResultListGenerator(IDocument doc) { m_doc = doc; }

        public IEnumerable<IDisplayPosition> ResultList { get; private set; }
        public bool bSuccessfull { get; private set; }
        public Exception Exception { get; private set; }

        public void Run(object state)
        {
            try
            {
                ResultList = Central.Instance.GlobalTemplates().simtemplate.SourceTemplate.GetTemplates()
                    .Where(pvt => TemplateAttributes.AllowResult(pvt))
                    .Select(pvt => (IDisplayPosition)new Evdavik.Aggr.PositionList.DisplayPosition(pvt.Name, TemplateAttributes.Label(pvt) ?? pvt.Name))
                    .ToList();
                bSuccessfull = true;
            }
            catch (Exception e)
            {
                Exception = e;
                bSuccessfull = false;
            }
        }
    }
}
