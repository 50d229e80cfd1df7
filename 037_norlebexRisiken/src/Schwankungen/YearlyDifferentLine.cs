/*
 * Builds the row that switches between one set of values and values per plan year: a checkbox, a
 * year label and a year combo spanning four cells. SetDocument copies the document's flag into the
 * controls and fills the combo with the plan dates. Toggling the checkbox and changing the
 * selected year both raise DataChanged, also when SetDocument itself causes the change.
 */
using teldarel.data;
using System.Windows.Forms;

namespace norlebex.Risiken.Schwankungen
{
    internal class YearlyDifferentLine : BasicLine
    {
        protected Label m_labelyears;
        protected ComboBox m_boxyears;
        protected CheckBox m_enablemultiyear;

        public delegate void DataChangedHandler();
        /// <summary>
        /// Can fire during SetDocument when the checkbox state changes, which happens before the
        /// combo is refilled.
        /// </summary>
        public event DataChangedHandler DataChanged;

        public YearlyDifferentLine(TableLayoutPanel tlp) : base(tlp)
        {
            m_labelyears = new Label
            {
                Text = "Jahr",
                Anchor = AnchorStyles.Right,
                AutoSize = true
            };
            m_boxyears = new ComboBox
            {
                Width = 80
            };
            m_enablemultiyear = new CheckBox
            {
                Text = "jährlich verschieden",
                AutoSize = true
            };

            m_boxyears.SelectedIndexChanged += new System.EventHandler(this.m_boxyears_SelectedIndexChanged);
            m_enablemultiyear.CheckedChanged += new System.EventHandler(this.m_enablemultiyear_CheckedChanged);

            AddControl(m_enablemultiyear, 1);
            AddControl(m_labelyears, 1);
            AddControl(m_boxyears, 4);
        }
        public bool YearlyDifferent => m_enablemultiyear.Checked;
        /// <summary>
        /// -1 when nothing is selected; otherwise the index into Planungen, since the combo lists
        /// the plans in that order.
        /// </summary>
        public int SelectedPlanjahr => m_boxyears.SelectedIndex;
        
        private void InternalSetYears(Jahresabschluesse planungen)
        {
            if (planungen != null && m_boxyears != null)
            {
                m_boxyears.Items.Clear();
                for (int i = 0; i < planungen.Length; i++)
                    m_boxyears.Items.Add(planungen[i].Stichtag.ToShortDateString());
                // Selecting index 0 raises SelectedIndexChanged and therefore DataChanged. With no
                // plans no year is selected.
                if (m_boxyears.Items.Count > 0)
                    m_boxyears.SelectedIndex = 0;
            }
        }
        public void SetDocument(Evdavik.Aggr.SchwankungenDocument doc)
        {
            m_enablemultiyear.Checked = doc.YearlyDifferent;
            // The enabled states are set here as well, because CheckedChanged does not fire when
            // Checked keeps its value.
            m_labelyears.Enabled = doc.YearlyDifferent;
            m_boxyears.Enabled = doc.YearlyDifferent;

            InternalSetYears(doc.Planungen);
        }
        private void m_boxyears_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            DataChanged?.Invoke();
        }

        private void m_enablemultiyear_CheckedChanged(object sender, System.EventArgs e)
        {
            // The label and combo follow the checkbox, so a year can only be picked while values
            // differ per year.
            m_labelyears.Enabled = YearlyDifferent;
            m_boxyears.Enabled = YearlyDifferent;
            DataChanged?.Invoke();
        }
    }
}
