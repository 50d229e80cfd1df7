/*
 * A WinForms user control that edits the cost positions of a wind park in a grid, with one row per
 * entry of the park's kostenstruktur.positionen. The constructor builds the designer layout first.
 * It then fills the three combo-box columns: two from fixed tables of scope and payment values,
 * and one from the current risk factor definitions. Only after that does it bind the positions
 * list to the binding source behind the grid. For each row, a combo cell writes the ValueMember of
 * the chosen item into the bound object's property named by the column's DataPropertyName.
 */
using Evdavik.Destiny.options;
using norlebex.Risikofaktor;
using Evdavik.BaseData;
using Evdavik.DropZone;
using Evdavik.TimeSeries;
using Evdavik.Utility;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using norlebex.Wind;
using System.Windows.Forms;
using Evdavik.Destiny.controls;

namespace norlebex.Investition
{
    public class KostenDefPage : UserControl
    {
        /// <summary>
        /// Pairs a Scope value with its German display text. The property names scope and Label are
        /// the strings used as ValueMember and DisplayMember in the constructor, so renaming either
        /// one breaks the combo binding without a compile error.
        /// </summary>
        readonly struct ScopeData
        {
            public Scope scope { get; }
            public string Label { get; }

            public ScopeData (Scope scope, string label)
            {
                this.scope = scope;
                this.Label = label;
            }
        }

        /// <summary>
        /// The array order is the dropdown order. The undefined entry with an empty label shows a
        /// blank cell for positions without a scope. Any Scope value stored in a position that is
        /// missing here cannot be mapped and raises the grid's DataError for that cell. Inside this
        /// class, the simple name Scope in an expression means the column field, which is why the
        /// enum is written out in full.
        /// </summary>
        static readonly ScopeData[] slist = new ScopeData[]
        {
            new ScopeData(norlebex.Wind.Scope.undefined, string.Empty),
            new ScopeData (norlebex.Wind.Scope.park, "alle Teilprojekte im Projekt"),
            new ScopeData(norlebex.Wind.Scope.szenario,"alle Teilprojekte im Szenario"),
            new ScopeData(norlebex.Wind.Scope.cluster, "pro Teilprojekt")
        };

        /// <summary>
        /// Pairs a PaymentMethod with its display text. As with ScopeData, the property names
        /// payment and Label must match the member strings given to the Payment column.
        /// </summary>
        readonly struct PaymentData
        {
            public PaymentMethod payment { get; }
            public string Label { get; }

            public PaymentData (PaymentMethod payment, string Label)
            {
                this.payment = payment;
                this.Label = Label;
            }
        }

        /// <summary>
        /// Unlike slist, this table has no undefined entry, so every Payment value a position holds
        /// must be one of these four or the cell raises DataError.
        /// </summary>
        static readonly PaymentData[] plist = new PaymentData[]
        {
            new PaymentData(PaymentMethod.permanent, "fortlaufend/täglich"),
            new PaymentData(PaymentMethod.yearlybefore, "jährlich im Voraus"),
            new PaymentData (PaymentMethod.yearlyafter_oldprice, "jährlich nachträglich zum alten Preis"),
            new PaymentData(PaymentMethod.yearlyafter_newprice, "jährlich nachträglich zum neuen Preis")
        };

        /// <summary>
        /// The park whose positions list is bound to the grid in the constructor.
        /// </summary>
        private Windpark m_park;

        /// <summary>
        /// The current scenario of fi is made to ensure creation for every risk factor definition
        /// before those definitions are offered as choices.
        /// </summary>
        public KostenDefPage (IFormOptions form, Windpark park, Faktoreninventar fi)
        {
            // Must run first, because it creates the column objects Scope, Payment and RF that the
            // next lines configure.
            this.InitializeComponent ();

            m_park = park;

            Text = "Kostenstruktur";

            Scope.DataSource = slist;
            Scope.DisplayMember = "Label";
            Scope.ValueMember = "scope";

            Payment.DataSource = plist;
            Payment.DisplayMember = "Label";
            Payment.ValueMember = "payment";

            // The cast reaches the concrete definitions type to read All, and throws
            // InvalidCastException if CurrentDefinitions is of another type. ToArray takes one
            // snapshot, so EnsureCreation and the combo list see the same definitions.
            var list = ((Evdavik.TimeSeries.Data._RFDefinitions)RFSetup.CurrentDefinitions).All.ToArray();
            fi.CurrentSzenario.EnsureCreation(list);
            // Each cell stores the definition's ID string in the position's RF property and shows
            // its label. The DisplayMember and ValueMember strings below must match the property
            // names of the projected items.
            RF.DataSource = list.Select(x => new b<string, string>(x.ID, x.label)).ToList();
            RF.DisplayMember = "label";
            RF.ValueMember = "ID";

            // Done last, so that all three combo columns already hold their item lists when the
            // bound rows are first displayed. This replaces the typeof(KostenDef) placeholder set
            // in InitializeComponent.
            kostenstrukturBindingSource.DataSource = m_park.kostenstruktur.positionen;
        }

        /// <summary>
        /// The components container owns the binding source, which is created with it, so disposing
        /// the container releases that source too.
        /// </summary>
        protected override void Dispose (bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose ();
            }
            base.Dispose (disposing);
        }

        private void dataGridView1_CellContentClick (object sender, DataGridViewCellEventArgs e)
        {

        }

        private void dataGridView1_DataError (object sender, DataGridViewDataErrorEventArgs e)
        {
            
        }

        #region Designer
        private IContainer components;

        /// <summary>
        /// Builds the grid and its columns inside BeginInit/EndInit and SuspendLayout/ResumeLayout,
        /// so that the column and binding settings take effect together.
        /// </summary>
        private void InitializeComponent ()
        {
            components = new Container();
            var DataGridViewCellStyle3 = new DataGridViewCellStyle();
            var DataGridViewCellStyle4 = new DataGridViewCellStyle();
            dataGridView1 = new Evdavik.BaseCtrl.NewRowGrid();
            Label = new DataGridViewTextBoxColumn();
            RF = new DataGridViewComboBoxColumn();
            Scope = new DataGridViewComboBoxColumn();
            defaultValidFromDataGridViewTextBoxColumn = new DataGridViewTextBoxColumn();
            defaultValidToDataGridViewTextBoxColumn = new DataGridViewTextBoxColumn();
            Payment = new DataGridViewComboBoxColumn();
            kostenstrukturBindingSource = new BindingSource(components);
            dataGridViewComboBoxColumn1 = new DataGridViewComboBoxColumn();
            dataGridViewComboBoxColumn2 = new DataGridViewComboBoxColumn();
            dataGridViewComboBoxColumn3 = new DataGridViewComboBoxColumn();
            dataGridViewComboBoxColumn4 = new DataGridViewComboBoxColumn();
            dataGridViewComboBoxColumn5 = new DataGridViewComboBoxColumn();
            ((ISupportInitialize)dataGridView1).BeginInit();
            ((ISupportInitialize)kostenstrukturBindingSource).BeginInit();
            SuspendLayout();
            // 
            // dataGridView1
            // 
            dataGridView1.AutoGenerateColumns = false;
            dataGridView1.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            // Only these six columns are placed in the grid, from left to right in this order.
            // With AutoGenerateColumns off, no others are created, and each DataPropertyName must
            // name a property of the bound items.
            dataGridView1.Columns.AddRange(new DataGridViewColumn[] { Label, RF, Scope, defaultValidFromDataGridViewTextBoxColumn, defaultValidToDataGridViewTextBoxColumn, Payment });
            // The grid is attached to the binding source, not to the list itself, so replacing the
            // source's DataSource in the constructor switches the rows without rebinding the grid.
            dataGridView1.DataSource = kostenstrukturBindingSource;
            dataGridView1.Dock = DockStyle.Fill;
            dataGridView1.Location = new Point(0, 0);
            dataGridView1.Name = "dataGridView1";
            dataGridView1.Size = new Size(476, 210);
            dataGridView1.TabIndex = 0;
            // Because a handler is attached, the grid does not show its default error dialog when
            // a cell value cannot be converted or is not found in a combo column's list.
            dataGridView1.DataError += new DataGridViewDataErrorEventHandler(dataGridView1_DataError);
            dataGridView1.CellContentClick += new DataGridViewCellEventHandler(dataGridView1_CellContentClick);
            // 
            // Label
            // 
            Label.DataPropertyName = "label";
            Label.HeaderText = "Position";
            Label.Name = "Label";
            Label.Width = 200;
            // 
            // RF
            // 
            RF.DataPropertyName = "RF";
            // The dropdown button is drawn only in the current cell, and other cells show plain
            // text.
            RF.DisplayStyleForCurrentCellOnly = true;
            RF.HeaderText = "Risikofaktor";
            RF.Name = "RF";
            RF.Width = 150;
            // 
            // Scope
            // 
            Scope.DataPropertyName = "scope";
            Scope.DisplayStyleForCurrentCellOnly = true;
            Scope.HeaderText = "Geltungsbereich";
            Scope.Name = "Scope";
            Scope.Resizable = DataGridViewTriState.True;
            Scope.Width = 120;
            // 
            // defaultValidFromDataGridViewTextBoxColumn
            // 
            defaultValidFromDataGridViewTextBoxColumn.DataPropertyName = "DefaultValidFrom";
            // The two date columns are right-aligned through their own cell styles.
            DataGridViewCellStyle3.Alignment = DataGridViewContentAlignment.MiddleRight;
            defaultValidFromDataGridViewTextBoxColumn.DefaultCellStyle = DataGridViewCellStyle3;
            defaultValidFromDataGridViewTextBoxColumn.HeaderText = "Standard gültig ab";
            defaultValidFromDataGridViewTextBoxColumn.Name = "defaultValidFromDataGridViewTextBoxColumn";
            // 
            // defaultValidToDataGridViewTextBoxColumn
            // 
            defaultValidToDataGridViewTextBoxColumn.DataPropertyName = "DefaultValidTo";
            DataGridViewCellStyle4.Alignment = DataGridViewContentAlignment.MiddleRight;
            defaultValidToDataGridViewTextBoxColumn.DefaultCellStyle = DataGridViewCellStyle4;
            defaultValidToDataGridViewTextBoxColumn.HeaderText = "Standard gültig bis";
            defaultValidToDataGridViewTextBoxColumn.Name = "defaultValidToDataGridViewTextBoxColumn";
            // 
            // Payment
            // 
            Payment.DataPropertyName = "Payment";
            Payment.DisplayStyleForCurrentCellOnly = true;
            Payment.HeaderText = "Zahlungsweise";
            Payment.Name = "Payment";
            Payment.Resizable = DataGridViewTriState.True;
            // Clicking the header sorts only if the bound list supports sorting.
            Payment.SortMode = DataGridViewColumnSortMode.Automatic;
            Payment.Width = 150;
            // 
            // kostenstrukturBindingSource
            // 
            kostenstrukturBindingSource.DataSource = typeof(KostenDef);
            // 
            // dataGridViewComboBoxColumn1
            // 
            dataGridViewComboBoxColumn1.DataPropertyName = "scope";
            dataGridViewComboBoxColumn1.HeaderText = "Geltungsbereich";
            dataGridViewComboBoxColumn1.Name = "dataGridViewComboBoxColumn1";
            dataGridViewComboBoxColumn1.Resizable = DataGridViewTriState.True;
            dataGridViewComboBoxColumn1.Width = 120;
            // 
            // dataGridViewComboBoxColumn2
            // 
            dataGridViewComboBoxColumn2.DataPropertyName = "scope";
            dataGridViewComboBoxColumn2.DisplayStyleForCurrentCellOnly = true;
            dataGridViewComboBoxColumn2.HeaderText = "Geltungsbereich";
            dataGridViewComboBoxColumn2.Name = "dataGridViewComboBoxColumn2";
            dataGridViewComboBoxColumn2.Resizable = DataGridViewTriState.True;
            dataGridViewComboBoxColumn2.Width = 120;
            // 
            // dataGridViewComboBoxColumn3
            // 
            dataGridViewComboBoxColumn3.DataPropertyName = "Payment";
            dataGridViewComboBoxColumn3.HeaderText = "Zahlungsweise";
            dataGridViewComboBoxColumn3.Name = "dataGridViewComboBoxColumn3";
            dataGridViewComboBoxColumn3.Resizable = DataGridViewTriState.True;
            dataGridViewComboBoxColumn3.SortMode = DataGridViewColumnSortMode.Automatic;
            // 
            // dataGridViewComboBoxColumn4
            // 
            dataGridViewComboBoxColumn4.DataPropertyName = "scope";
            dataGridViewComboBoxColumn4.DisplayStyleForCurrentCellOnly = true;
            dataGridViewComboBoxColumn4.HeaderText = "Geltungsbereich";
            dataGridViewComboBoxColumn4.Name = "dataGridViewComboBoxColumn4";
            dataGridViewComboBoxColumn4.Resizable = DataGridViewTriState.True;
            dataGridViewComboBoxColumn4.Width = 120;
            // 
            // dataGridViewComboBoxColumn5
            // 
            dataGridViewComboBoxColumn5.DataPropertyName = "Payment";
            dataGridViewComboBoxColumn5.DisplayStyleForCurrentCellOnly = true;
            dataGridViewComboBoxColumn5.HeaderText = "Zahlungsweise";
            dataGridViewComboBoxColumn5.Name = "dataGridViewComboBoxColumn5";
            dataGridViewComboBoxColumn5.Resizable = DataGridViewTriState.True;
            dataGridViewComboBoxColumn5.SortMode = DataGridViewColumnSortMode.Automatic;
            dataGridViewComboBoxColumn5.Width = 150;
            // 
            // KostenDefPage
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            // The grid fills the control (DockStyle.Fill), so resizing the page resizes the grid.
            Controls.Add(dataGridView1);
            Name = "KostenDefPage";
            Size = new Size(476, 210);
            ((ISupportInitialize)dataGridView1).EndInit();
            ((ISupportInitialize)kostenstrukturBindingSource).EndInit();
            // Passing false resumes layout without forcing an immediate layout pass.
            ResumeLayout(false);
        }

        private DataGridView dataGridView1;
        private BindingSource kostenstrukturBindingSource;
        private DataGridViewComboBoxColumn dataGridViewComboBoxColumn1;
        private DataGridViewTextBoxColumn Label;
        private DataGridViewComboBoxColumn RF;
        private DataGridViewComboBoxColumn dataGridViewComboBoxColumn2;
        private DataGridViewComboBoxColumn Scope;
        private DataGridViewTextBoxColumn defaultValidFromDataGridViewTextBoxColumn;
        private DataGridViewTextBoxColumn defaultValidToDataGridViewTextBoxColumn;
        private DataGridViewComboBoxColumn dataGridViewComboBoxColumn3;
        private DataGridViewComboBoxColumn Payment;
        private DataGridViewComboBoxColumn dataGridViewComboBoxColumn4;
        private DataGridViewComboBoxColumn dataGridViewComboBoxColumn5;
        #endregion
    }
}
