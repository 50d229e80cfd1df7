/*
 * An editor for a Sales object. The sale date, sale side costs, emergency-sale duration and
 * emergency-sale discount are bound through saleBindingSource, and the grid lists one multiplier
 * row per kind of use. The constructor fills the combo columns' lookup lists and sets the cell
 * formats. The Sales setter then replaces the bound object and completes its Multipliers list
 * before the binding source sees it.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Linq;
using teldarel.common;

namespace norlebex.Immo
{
    public partial class SaleControl : UserControl
    {
        public SaleControl()
        {
            InitializeComponent();
            // Mono's combo cells ignore ValueMember and DisplayMember: there the columns take cells that map them.
            if ( Type.GetType("Mono.Runtime") != null )
                foreach ( var c in new[] { kindColumn, rentedreference, rentedprice, unrentedreference, unrentedprice } )
                    c.CellTemplate = new Evdavik.BaseCtrl.MonoComboCell() { DisplayStyleForCurrentCellOnly = true };
            // Each combo column shows an entry's label and stores its key field in the bound row;
            // ToArray fixes the lookup lists as they are at construction.
            kindColumn.DataSource = KindOfUse.AllKinds.ToArray();
            kindColumn.DisplayMember = "label";
            kindColumn.ValueMember = "kind";
            rentedreference.DataSource = SaleReference.AllReferences.ToArray();
            rentedreference.DisplayMember = "label";
            rentedreference.ValueMember = "reference";
            unrentedreference.DataSource = SaleReference.AllReferences.ToArray();
            unrentedreference.DisplayMember = "label";
            unrentedreference.ValueMember = "reference";
            rentedprice.DataSource = SalePrice.AllReferences.ToArray();
            rentedprice.DisplayMember = "label";
            rentedprice.ValueMember = "price";
            unrentedprice.DataSource = SalePrice.AllReferences.ToArray();
            unrentedprice.DisplayMember = "label";
            unrentedprice.ValueMember = "price";
            // Percent display for the rlz column comes from a formatter built over the grid and
            // that column, kept in m_pfrlz.
            m_pfrlz = new Evdavik.Sim.Forms.PercentFormatter(dgv1,rlz);
            // One cluster with two entries, named currency and percent, is shared by the abschlag
            // and zuschlag columns; aufschlag keeps no cluster.
            NumberFormatCluster nfc = new NumberFormatCluster(new currency[]{new currency{exponent=-2,digits=1,name="currency",text="PP"}, new currency{exponent=-2,digits=1,name="percent",text="%"}}, new DirectFormatMatch());
            abschlag.DefaultCellStyle.Format = "0.000";
            abschlag.NFC = nfc;
            zuschlag.NFC = nfc;
        }

        Evdavik.Sim.Forms.PercentFormatter m_pfrlz;

        Sales m_sales;
        /// <summary>
        /// Typed as object so a bound value can be assigned; null or DBNull produces a fresh Sales.
        /// </summary>
        public object Sales
        {
            get { return m_sales; }
            set
            {
                if ( value == null || Convert.IsDBNull(value) )
                {
                    m_sales = new Sales();
                }
                else
                {
                    m_sales = value as Sales;
                }
                // Adds a row for each kind with no multiplier, setting only its kind, and leaves
                // existing rows as they are; with three kinds and one stored, two rows are added.
                foreach ( KindOfUse k in KindOfUse.AllKinds )
                {
                    if(!(from x in m_sales.Multipliers where x.kind == k.kind select x).Any() )
                        m_sales.Multipliers.Add(new SaleMultiplier(){kind=k.kind});
                }
                // Assigned only after the list is complete, so the grid binds to every row at
                // once.
                saleBindingSource.DataSource = m_sales;
                // Under Mono the grid's list through the source's member "Multipliers" stays empty: there it shows the list itself.
                if ( Type.GetType("Mono.Runtime") != null )
                {
                    dgv1.DataMember = "";
                    dgv1.DataSource = m_sales.Multipliers;
                }
            }
        }
    }
}
