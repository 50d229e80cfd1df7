/*
 * Overview node of the questionnaire. It shows the checklist's general text and the chart rows
 * built by recalcChartRows(false), removing the chart's current last row before those rows are
 * recalculated.
 */
using teldarel.data;
using teldarel.data.erfolgspotentiale;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Controls;
//using Evdavik.Controls.Renderer;
using Evdavik.Documents;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Services;
using System.Windows.Forms;
using teldarel.data.erfolgspotentiale.definition;
using Evdavik.Elements.Table;

namespace norlebex.EP
{
    public class ErfolgspotentialeResultChartNode : EPNodeEdit
    {
        public ErfolgspotentialeResultChartNode
           () : base()
        {
            Text = Central.Instance.Translator ()["EP.Overview"];
            m_titeltext = 14;
            
        }
        protected override void OnSetDocument()
        {
            var content = Central.Instance.Catalog().Get<norlebex.EP.ErfolgspotentialeChecklist>("eperpscktxt");
            // The overview text is taken from the checklist only when the catalogue holds one.
            if (content != null) roottextcontrol.FormatedText = content.ErfolgspotentialeText();
            
       
            // Order matters here: the last row is removed first, then rows are recalculated, and
            // only then do base setup and control initialisation run on the result.
            chartcontrol.Chart.Remove(chartcontrol.Chart.rowcount() - 1);
            recalcChartRows(false);
           
            base.OnSetDocument();
            InitializeControls();

          
        }
    }
}
