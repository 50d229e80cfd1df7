using System.Windows.Forms;
using Evdavik.BaseCtrl;
using teldarel.data;
using Evdavik.Collections;
using Evdavik.Infrastructure;
// using Evdavik.XmlServices;
using Evdavik.TimeSeries.Data;
using Evdavik.TimeSeries;
// using Evdavik.Central;  (a type, not a namespace)
// using Evdavik.Audit;
using Evdavik.Basics;
// using Evdavik.TimeSeries.Functions;
// using Evdavik.Log;
// using Evdavik.Translations;
// using Evdavik.Grid;
// using Evdavik.Components;
using Evdavik.Controls;
// using Evdavik.esss;
using Evdavik.Infrastructure.Attributes;
// using TSMaths.Optim;
using Evdavik.DropZone;
// using Evdavik.Rechenschieber;
// using Evdavik.Infrastructure.Attributes.Data;
// using TSMaths.RootFinder;
using Evdavik.Destiny;
using Evdavik.Aggr;
using Evdavik.Sim;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Nodes;
using Evdavik.Services;
// using Evdavik.Web.Agents;
// using Evdavik.Page;
// using Evdavik.esss.Filter;
// using Evdavik.Summary;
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
