using System.Windows.Forms;
using Evdavik.Documents;
using teldarel.data;

namespace norlebex.Risiken
{
    /// <summary>
    /// Options page "Risikoaggregation": the risk options of the program (high-loss level,
    /// PoD per relevance class, estimate of the high-loss value, ...). The page edits a copy,
    /// whose changed values OK writes into RisikoOptions.Current (so the other pages' edits of
    /// these options, such as the Gesamtrating expert page's, stay).
    /// </summary>
    public class RisikoAggregationPage : UserControl
    {
        protected readonly RisikoOptions m_edit = new RisikoOptions(), m_shown = new RisikoOptions();
        protected readonly PropertyGrid m_grid = new PropertyGrid { Dock = DockStyle.Fill, ToolbarVisible = false, PropertySort = PropertySort.CategorizedAlphabetical };

        public RisikoAggregationPage(IFormOptions form)
        {
            Copy(RisikoOptions.Current, m_edit);
            Copy(RisikoOptions.Current, m_shown);
            m_grid.SelectedObject = m_edit;
            Controls.Add(m_grid);
            if (form != null) form.ApplyClicked += bOK => { if (bOK) Copy(m_edit, RisikoOptions.Current, p => !Equals(p.GetValue(m_edit), p.GetValue(m_shown))); };
        }

        private static void Copy(RisikoOptions from, RisikoOptions to, System.Func<System.Reflection.PropertyInfo, bool> changed = null)
        {
            foreach (var p in typeof(RisikoOptions).GetProperties())
                if (p.CanRead && p.CanWrite && p.GetIndexParameters().Length == 0 && p.GetSetMethod() != null && (changed == null || changed(p)))
                    p.SetValue(to, p.GetValue(from));
        }
    }
}
