using System.Windows.Forms;
using Evdavik.BaseCtrl;
using teldarel.data;
using Evdavik.Collections;
using Evdavik.Infrastructure;
// using Evdavik.XmlServices;  (namespace declared nowhere)
using Evdavik.TimeSeries.Data;
using Evdavik.TimeSeries;
// using Evdavik.Central;  (a type, not a namespace)
// using Evdavik.Audit;  (namespace declared nowhere)
using Evdavik.Basics;
// using Evdavik.TimeSeries.Functions;  (namespace declared nowhere)
// using Evdavik.Log;  (namespace declared nowhere)
// using Evdavik.Translations;  (namespace declared nowhere)
// using Evdavik.Grid;  (namespace declared nowhere)
// using Evdavik.Components;  (namespace declared nowhere)
using Evdavik.Controls;
// using Evdavik.esss;  (namespace declared nowhere)
using Evdavik.Infrastructure.Attributes;
// using TSMaths.Optim;  (namespace declared nowhere)
using Evdavik.DropZone;
// using Evdavik.Rechenschieber;  (namespace declared nowhere)
// using Evdavik.Infrastructure.Attributes.Data;  (namespace declared nowhere)
// using TSMaths.RootFinder;  (namespace declared nowhere)
using Evdavik.Destiny;
using Evdavik.Aggr;
using Evdavik.Sim;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Nodes;
using Evdavik.Services;
// using Evdavik.Web.Agents;  (namespace declared nowhere)
// using Evdavik.Page;  (namespace declared nowhere)
// using Evdavik.esss.Filter;  (namespace declared nowhere)
// using Evdavik.Summary;  (namespace declared nowhere)
using Evdavik;
using norlebex.Risikofaktor.forms;
using norlebex.uprofil.Forms;

namespace norlebex.Risikofaktor.forms
{
    /// <summary>
    /// A planning input page with one box that lists the parameter input lines of the current
    /// risk-factor definitions.
    /// </summary>
    public class PlanRF : IstInput
    {
        public PlanRF(PropertyTemplate jt): base(jt, null)
        {
        }

        public override void CreateBoxes()
        {
            m_boxes = new GenericJABox[1];
            m_boxes[0] = new GenericJABox();
            m_boxes[0].Text = Central.Instance.Translator()["VC.PlanungVerwendeteParameter"];
        }
        public override void CreateLines()
        {
            // CreateLines relies on CreateBoxes having filled m_boxes first.
            this.box = m_boxes[0];
            foreach (var line in RFSetup.CurrentDefinitions.RFInputLines())
                this.Addline(line);
        }
    }

}
