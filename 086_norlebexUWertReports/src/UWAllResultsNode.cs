/*
 * Supplies a node whose control is a single UWAllResultsControl, created on the first request and
 * returned again on every later call.
 */
using System.Windows.Forms;
// using norlebex.UProfil.Data;
using Investigator;
using Evdavik.Documents;
using Evdavik.Nodes;

namespace norlebex.UWert.Reports
{
    public class UWAllResultsNode : FormNode
    {
        private UWAllResultsControl m_form;

        public override Control control()
        {
            return m_form ?? (m_form = new UWAllResultsControl());
        }
    }
}
