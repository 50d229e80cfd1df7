using System.Windows.Forms;
using Evdavik.Documents;

namespace norlebex.BeteiligungsControlling
{
    /// <summary>
    /// Picks the two key figures (x and y axis) of one portfolio chart from the document's chart
    /// items (ZalnoliaCtrlData.GraphicItems).
    /// </summary>
    public class GraphikControl : UserControl
    {
        private readonly ComboBox m_x = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Left = 80, Top = 8, Width = 250 };
        private readonly ComboBox m_y = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Left = 80, Top = 38, Width = 250 };

        public GraphikControl()
        {
            Controls.Add(new Label { Text = "X-Achse", Left = 8, Top = 11, Width = 70 });
            Controls.Add(new Label { Text = "Y-Achse", Left = 8, Top = 41, Width = 70 });
            Controls.Add(m_x);
            Controls.Add(m_y);
        }

        public int SelectedIndexX { get { return m_x.SelectedIndex; } set { m_x.SelectedIndex = value; } }
        public int SelectedIndexY { get { return m_y.SelectedIndex; } set { m_y.SelectedIndex = value; } }

        /// <summary>Fills both lists with the document's chart items (fixed key figures, then the extra columns).</summary>
        public void SetDoc(ZalnoliaCtrlData doc, IDocument idoc)
        {
            foreach (var box in new[] { m_x, m_y })
            {
                box.Items.Clear();
                box.Items.AddRange(doc.GraphicItems);
            }
        }
    }
}
