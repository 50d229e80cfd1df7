using System.Windows.Forms;
using Evdavik.Documents;
using teldarel.data;

namespace norlebex.Risiken
{
    /// <summary>
    /// Options page "Risikoaggregation": the risk options of the program (high-loss level,
    /// PoD per relevance class, estimate of the high-loss value, ...). The page edits a copy,
    /// which OK/Apply writes into RisikoOptions.Current.
    /// </summary>
    public class RisikoAggregationPage : UserControl
    {
        protected readonly RisikoOptions m_edit = new RisikoOptions();
        protected readonly PropertyGrid m_grid = new PropertyGrid { Dock = DockStyle.Fill, ToolbarVisible = false, PropertySort = PropertySort.CategorizedAlphabetical };

        public RisikoAggregationPage(IFormOptions form)
        {
            Copy(RisikoOptions.Current, m_edit);
            m_grid.SelectedObject = m_edit;
            Controls.Add(m_grid);
            if (form != null) form.ApplyClicked += bOK => { if (bOK) Copy(m_edit, RisikoOptions.Current); };
        }

        private static void Copy(RisikoOptions from, RisikoOptions to)
        {
            foreach (var p in typeof(RisikoOptions).GetProperties())
                if (p.CanRead && p.CanWrite && p.GetIndexParameters().Length == 0 && p.GetSetMethod() != null)
                    p.SetValue(to, p.GetValue(from));
        }
    }
}
