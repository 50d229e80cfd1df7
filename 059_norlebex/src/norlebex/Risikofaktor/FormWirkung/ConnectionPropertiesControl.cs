/*
 * Edits one RFElast attached to a diagram connection. Setting Elasticity copies its Disabled,
 * ElastStyle, Param and Bezugsgroesse into the checkbox, dropdown, number box and tree. Each
 * editor's change event writes its value back to the object and then sets the connection's text
 * from the object's ToString. Those write-backs need both an elasticity and a connection, except
 * the Bezugsgroesse tree, which needs only an elasticity.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Aggr;
using Evdavik.Aggr.TreeHelper;
using Evdavik.BaseCtrl;
using Evdavik.Documents;
using Evdavik.Fluctuation;
// using Evdavik.Localisation;
using Evdavik.Properties;
// using Evdavik.SimBody;
// using Evdavik.SimFoundation;
// using Evdavik.SimFoundation.Filter;
using Telerik.WinControls.UI;
using norlebex.Jitter;

namespace norlebex.Risikofaktor.FormWirkung
{
    public class ConnectionPropertiesControl : UserControl
    {
        private TreeEditorElement m_tree;
        private RFElast m_elasticity;
        private RadDiagramConnection connection;

        private IContainer components;
        private RadLabel radLabel1;
        private RadLabel radLabel3;
        private DoubleBox boxParameter;
        private RadDropDownList boxOperation;
        private RadCheckBox boxDisabled;
        private RadPanel radPanel1;
        private RadPanel radPanel2;
        private RadLabel radLabel7;
        private RadDropDownButton boxBezugsgroesse;
        private RadLabel radLabel5;

        public ConnectionPropertiesControl()
        {
            InitializeComponent();

            // Only two styles are offered. The dropdown shows the string (Value) and returns the
            // enum (Key) as SelectedValue, which BoxOperation_SelectedValueChanged casts back to
            // RFElastStyle.
            List<KeyValuePair<RFElastStyle, string>> modelOptions = new List<KeyValuePair<RFElastStyle, string>>
                   {
                       new KeyValuePair<RFElastStyle, string>(RFElastStyle.Constant, "Multiplikativ"),
                       new KeyValuePair<RFElastStyle, string>(RFElastStyle.Cumulative, "Exponentiell"),
                   };

            boxOperation.DisplayMember = "Value";
            boxOperation.ValueMember = "Key";
            boxOperation.DataSource = modelOptions;
            boxOperation.SelectedValueChanged += BoxOperation_SelectedValueChanged;


            boxDisabled.CheckStateChanged += BoxDisabled_CheckStateChanged;



            boxParameter.ValueChanged += BoxParameter_ValueChanged;

            boxBezugsgroesse.Validated += BoxBezugsgroesse_Validated;

            // m_tree shows a tree in the Bezugsgroesse dropdown button; its helper gets a
            // predicate that returns true for every item.
            m_tree = new TreeEditorElementButton(boxBezugsgroesse);
            m_tree.Helper = new PositionTreeHelper(null, x=>true);

            m_tree.TreeView.Nodes.Add("(keine)");
            m_tree.Initialize();

        }

        /// <summary>
        /// Writes the tree's selection on Validated, not on every selection change, and does not
        /// refresh the connection text.
        /// </summary>
        private void BoxBezugsgroesse_Validated(object sender, EventArgs e)
        {
            if (m_elasticity != null)
                m_elasticity.Bezugsgroesse = m_tree.Selected;
        }

        /// <summary>
        /// Dereferences Connection and m_elasticity without checks, so each caller tests both for
        /// null first.
        /// </summary>
        private void UpdateText()
        {
          
                Connection.Text = m_elasticity.ToString();
         
        }

        /// <summary>
        /// Stores the new parameter immediately, so the connection label follows each edit.
        /// </summary>
        private void BoxParameter_ValueChanged(double newvalue)
        {
            if ((m_elasticity != null) && (Connection != null))
            {
                m_elasticity.Param = newvalue;
                UpdateText();
            }
        }

        void BoxDisabled_CheckStateChanged(object sender, EventArgs e)
        {
            if ((m_elasticity != null) && (Connection != null))
            {
                m_elasticity.Disabled = boxDisabled.Checked;
                UpdateText();
            }
        }

        private void BoxOperation_SelectedValueChanged(object sender, EventArgs e)
        {
            // SelectedValue can be null while the dropdown has no selection, which would make the
            // enum cast throw.
            if ((m_elasticity != null) && (boxOperation.SelectedValue != null) && (Connection != null))
            {
                m_elasticity.ElastStyle = (RFElastStyle)boxOperation.SelectedValue;
                UpdateText();
            }

        }


        public RFElast Elasticity
        {
            get
            {
                return m_elasticity;
            }
            set
            {
                // Assigned before the editors are filled, so the change events those assignments
                // raise write the same values into this object rather than the previous one. A
                // null value leaves the editors showing the old values.
                m_elasticity = value;
                if (value != null)
                {
                    boxDisabled.Checked = value.Disabled;
                    boxOperation.SelectedValue = value.ElastStyle;
                    boxParameter.SetDoubleValue(value.Param);
                    m_tree.Selected = value.Bezugsgroesse;
                }

            }
        }

        public RadDiagramConnection Connection
        {
            get
            {
                return connection;
            }
            set
            {
                connection = value;
                // With no connection the control hides itself, and the guarded handlers stop
                // writing.
                Visible = value != null;
            }
        }

        protected override void Dispose(bool disposing)
        {
            // components is never assigned in this class, so this branch only runs if it is set
            // elsewhere.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.radLabel1 = new RadLabel();
            this.radLabel3 = new RadLabel();
            this.boxParameter = new DoubleBox();
            this.boxOperation = new RadDropDownList();
            this.boxDisabled = new RadCheckBox();
            this.radPanel1 = new RadPanel();
            this.radPanel2 = new RadPanel();
            this.radLabel5 = new RadLabel();
            this.boxBezugsgroesse = new RadDropDownButton();
            this.radLabel7 = new RadLabel();
            ((ISupportInitialize)(this.radLabel1)).BeginInit();
            ((ISupportInitialize)(this.radLabel3)).BeginInit();
            ((ISupportInitialize)(this.boxOperation)).BeginInit();
            ((ISupportInitialize)(this.boxDisabled)).BeginInit();
            ((ISupportInitialize)(this.radPanel1)).BeginInit();
            this.radPanel1.SuspendLayout();
            ((ISupportInitialize)(this.radPanel2)).BeginInit();
            this.radPanel2.SuspendLayout();
            ((ISupportInitialize)(this.radLabel5)).BeginInit();
            ((ISupportInitialize)(this.boxBezugsgroesse)).BeginInit();
            ((ISupportInitialize)(this.radLabel7)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabel1
            // 
            this.radLabel1.Location = new Point(13, 10);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new Size(57, 18);
            this.radLabel1.TabIndex = 0;
            this.radLabel1.Text = "Parameter";
            // 
            // radLabel3
            // 
            this.radLabel3.Location = new Point(13, 34);
            this.radLabel3.Name = "radLabel3";
            this.radLabel3.Size = new Size(57, 18);
            this.radLabel3.TabIndex = 1;
            this.radLabel3.Text = "Operation";
            // 
            // boxParameter
            // 
            this.boxParameter.AllowNull = false;
            this.boxParameter.AutoErrorProvider = false;
            this.boxParameter.ErrorProvider = null;
            this.boxParameter.Location = new Point(106, 7);
            this.boxParameter.Margin = new Padding(3, 1, 3, 1);
            this.boxParameter.MaxExclusive = false;
            this.boxParameter.MinExclusive = false;
            this.boxParameter.Name = "boxParameter";
            this.boxParameter.Size = new Size(100, 20);
            this.boxParameter.TabIndex = 2;
            this.boxParameter.TextAlign = HorizontalAlignment.Right;
            // 
            // boxOperation
            // 
            this.boxOperation.DropDownAnimationEnabled = true;
            this.boxOperation.Location = new Point(106, 31);
            this.boxOperation.Name = "boxOperation";
            this.boxOperation.Size = new Size(124, 20);
            this.boxOperation.TabIndex = 3;
            this.boxOperation.Text = "radDropDownList1";
            // 
            // boxDisabled
            // 
            this.boxDisabled.Location = new Point(106, 59);
            this.boxDisabled.Name = "boxDisabled";
            this.boxDisabled.Size = new Size(74, 18);
            this.boxDisabled.TabIndex = 5;
            this.boxDisabled.Text = "Deaktiviert";
            // 
            // radPanel1
            // 
            this.radPanel1.Controls.Add(this.radLabel1);
            this.radPanel1.Controls.Add(this.boxDisabled);
            this.radPanel1.Controls.Add(this.radLabel3);
            this.radPanel1.Controls.Add(this.boxOperation);
            this.radPanel1.Controls.Add(this.boxParameter);
            this.radPanel1.Location = new Point(3, 3);
            this.radPanel1.Name = "radPanel1";
            this.radPanel1.Size = new Size(309, 83);
            this.radPanel1.TabIndex = 6;
            // 
            // radPanel2
            // 
            this.radPanel2.Controls.Add(this.radLabel5);
            this.radPanel2.Controls.Add(this.boxBezugsgroesse);
            this.radPanel2.Controls.Add(this.radLabel7);
            this.radPanel2.Location = new Point(3, 92);
            this.radPanel2.Name = "radPanel2";
            this.radPanel2.Size = new Size(309, 104);
            this.radPanel2.TabIndex = 7;
            // 
            // radLabel5
            // 
            this.radLabel5.Location = new Point(16, 3);
            this.radLabel5.Name = "radLabel5";
            this.radLabel5.Size = new Size(191, 18);
            this.radLabel5.TabIndex = 9;
            this.radLabel5.Text = "abweichende Berechnungsgrundlage";
            // 
            // boxBezugsgroesse
            // 
            this.boxBezugsgroesse.Location = new Point(106, 21);
            this.boxBezugsgroesse.Name = "boxBezugsgroesse";
            this.boxBezugsgroesse.Size = new Size(140, 24);
            this.boxBezugsgroesse.TabIndex = 8;
            // 
            // radLabel7
            // 
            this.radLabel7.Location = new Point(13, 25);
            this.radLabel7.Name = "radLabel7";
            this.radLabel7.Size = new Size(71, 18);
            this.radLabel7.TabIndex = 6;
            this.radLabel7.Text = "Bezugsgröße";
            // 
            // ConnectionPropertiesControl
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.radPanel2);
            this.Controls.Add(this.radPanel1);
            this.Name = "ConnectionPropertiesControl";
            this.Size = new Size(384, 214);
            ((ISupportInitialize)(this.radLabel1)).EndInit();
            ((ISupportInitialize)(this.radLabel3)).EndInit();
            ((ISupportInitialize)(this.boxOperation)).EndInit();
            ((ISupportInitialize)(this.boxDisabled)).EndInit();
            ((ISupportInitialize)(this.radPanel1)).EndInit();
            this.radPanel1.ResumeLayout(false);
            this.radPanel1.PerformLayout();
            ((ISupportInitialize)(this.radPanel2)).EndInit();
            this.radPanel2.ResumeLayout(false);
            this.radPanel2.PerformLayout();
            ((ISupportInitialize)(this.radLabel5)).EndInit();
            ((ISupportInitialize)(this.boxBezugsgroesse)).EndInit();
            ((ISupportInitialize)(this.radLabel7)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
