/*
 * Builds the "SimMemory" options page from three check boxes, one for each memory setting of the
 * simulation. Each box is bound two-way to a property of SimOptions.CurrentInstance, so ticking a
 * box changes the options object and no separate save step is needed.
 */
using System.Windows.Forms;
using Evdavik.BasicApp;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace Evdavik.Aggr
{
    /// <summary>
    /// Options page "SimMemory" of the simulation advisor: how the simulation keeps its data
    /// (hard disk buffer, half precision, memory-saving quantiles), stored in SimOptions.CurrentInstance.
    /// </summary>
    [OptionsPage("SimMemory", "Simulationsberater Speicher")]
    public class SimMemoryDefinition : OptionsPageDefinition
    {
        public SimMemoryDefinition() : base("SimMemory", "Speicher") { }

        public override UserControl CreatePage(IFormOptions form, IDocument doc)
        {
            // The boxes bind to the instance that is current when the page is created. If
            // CurrentInstance is replaced later, they stay bound to the old object.
            var o = SimOptions.CurrentInstance;
            var page = new UserControl { Text = Text };
            var flow = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown };
            flow.Controls.Add(Box("Daten auf der Festplatte puffern", nameof(SimOptions.HardDisk), o));
            flow.Controls.Add(Box("Halbe Genauigkeit", nameof(SimOptions.HalfPrec), o));
            flow.Controls.Add(Box("Speicheroptimierte Quantilsstatistik", nameof(SimOptions.MemOptQuantil), o));
            page.Controls.Add(flow);
            return page;
        }

        static CheckBox Box(string text, string property, SimOptions o)
        {
            var cb = new CheckBox { Text = text, AutoSize = true };
            // OnPropertyChanged writes each click straight to the option. nameof keeps the bound
            // property name in step with SimOptions.
            cb.DataBindings.Add("Checked", o, property, false, DataSourceUpdateMode.OnPropertyChanged);
            return cb;
        }
    }
}
