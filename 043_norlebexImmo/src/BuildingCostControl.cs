/*
 * Binds a grid to a list of building cost rows and lets the user pick each row's class from a
 * definition list shown in a combo column. The Costs property supplies the rows through the
 * binding source, Definitions feeds the combo column its items, and the edit button opens a dialog
 * over the same definition object. Without Definitions the combo column has no items to map stored
 * class ids to labels.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace norlebex.Immo
{
    using Evdavik.Distribution;
    using teldarel.common;
    using norlebex.Risikofaktor;

    /// <summary>
    /// Control to edit <see cref="BuildingCostList"/>
    /// </summary>
    public partial class BuildingCostControl : UserControl
    {
        private BuildingCostList m_costs;
        private BuildingCostDefList m_def;

        /// <summary>
        /// Instantiate new instance
        /// </summary>
        public BuildingCostControl()
        {
            InitializeComponent();
            // Mono's combo cells ignore ValueMember and DisplayMember (see MonoComboCell)
            if (Type.GetType("Mono.Runtime") != null)
                cidDataGridViewTextBoxColumn.CellTemplate = new Evdavik.BaseCtrl.MonoComboCell() { DisplayStyleForCurrentCellOnly = true };
            // Default: Currency backed by Currency with 4 digits
            price.NFC = new NumberFormatCluster(new currency[] {
                new currency { name="currency", digits=4, text="€" },
                new currency { name="percent", digits=1, exponent=-2, exponenttext="%" },
                },new DirectFormatMatch());
        }

        private void btnEdit_Click(object sender, EventArgs e)
        {
            // Picks between two definition dialogs depending on RFSetup.IsLoaded; both receive the
            // shared m_def and are shown modally, so the click handler returns only after the
            // dialog closes.
            if(RFSetup.IsLoaded)
            {
                var frm = new FormBuildingCostDefinitionRF();
                frm.Definitions = m_def;
                frm.ShowDialog();
            }
            else
            {
                var frm = new FormBuildingCostDefinition();
                frm.Definitions = m_def;
                frm.ShowDialog();
            }
        }

        /// <summary>
        /// Exposure of current choice for building cost
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public object Costs
        {
            get
            {
                return m_costs;
            }
            set
            {
                // Null and DBNull, as a data-bound column may supply, become an empty list so the
                // grid still has a source; any other value is cast with as, so an object that is
                // not a BuildingCostList leaves m_costs null.
                if (value == null || value is System.DBNull)
                {
                    m_costs = new BuildingCostList();
                }
                else
                {
                    m_costs = value as BuildingCostList;
                }
                costBindingSource.DataSource = m_costs;
            }
        }

        /// <summary>
        /// Exposure of current definition of classes of building price
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public BuildingCostDefList Definitions
        {
            get
            {
                return m_def;
            }
            set
            {
                m_def = value;
                // A null definition list is stored but leaves the combo column with its previous
                // data source, display member and value member.
                if (m_def != null)
                {
                    cidDataGridViewTextBoxColumn.DataSource = m_def;
                    cidDataGridViewTextBoxColumn.DisplayMember = "label";
                    cidDataGridViewTextBoxColumn.ValueMember = "cid";
                }
            }
        }

        /// <summary>
        /// Handling DataError with an empty body stops the grid from showing its default error
        /// dialog for cell values it cannot format or parse.
        /// </summary>
        private void dgv1_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }
    }
}
