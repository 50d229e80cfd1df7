/*
 * A popup form that lists an owner combo box's items as clickable FlowLabels and writes the user's
 * choice back to that owner. SetData stores the owner, rebuilds one label per item stacked top to
 * bottom, and sizes the client area from the last label. Clicking a label hides the form and sets
 * the owner's SelectedIndex to that label's index. Clicking the form background or deactivating it
 * sets -1 instead. All three handlers dereference m_owner, so SetData must run first.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Windows.Forms.Design;

namespace Evdavik.FlowLayoutDoc
{
    public class FlowComboBoxDropDown : Form
    {
        /// <summary>
        /// Assigned only by SetData and null before then.
        /// </summary>
        internal FlowComboBox2 m_owner;
        private IContainer components;

        public FlowComboBoxDropDown()
        {
            InitializeComponent();
        }
        private void FlowComboBoxDropDown_Click(object sender, EventArgs e)
        {
            m_owner.SelectedIndex = -1;
            Hide();
        }

        private void FlowComboBoxDropDown_Leave(object sender, EventArgs e)
        {
            m_owner.SelectedIndex = -1;
            Hide();
        }

        #region preferred size

        /// <summary>
        /// Height is the last control's Bottom plus 2 px, which relies on SetData adding labels in
        /// top-to-bottom order. With no controls the proposed size comes back unchanged.
        /// </summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            if (this.Controls.Count == 0)
            {
                return proposedSize;
            }

            return new System.Drawing.Size(proposedSize.Width, this.Controls[this.Controls.Count-1].Bottom+2);
        }

        #endregion


        /// <summary>Fills the drop-down with one FlowLabel per item (Tag = index), stacked top to bottom.</summary>
        internal void SetData(System.Collections.Generic.List<FlowComboBox2.ComboBoxItem> items, FlowComboBox2 owner)
        {
            m_owner = owner;
            Controls.Clear();
            int y = 0;
            for (int i = 0; i < items.Count; i++)
            {
                // The Tag holds the item index as an int, which OnItemClick casts back.
                FlowLabel l = new FlowLabel() { Document = items[i].doc, Tag = i, Location = new Point(0, y) };
                l.Size = l.PreferredSize;
                l.Click += new EventHandler(OnItemClick);
                Controls.Add(l);
                // Each label starts at the previous label's bottom: heights 20 and 18 put the
                // second label at y=20 and a third at y=38.
                y = l.Bottom;
            }
            // Width follows the owner control, and height comes from the stacked labels.
            ClientSize = GetPreferredSize(new Size(owner.Width, 0));
        }

        protected void OnItemClick(object sender, EventArgs e)
        {
            Hide();
            m_owner.SelectedIndex = (int)(sender as Control).Tag;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(292, 273);
            this.ControlBox = false;
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FlowComboBoxDropDown";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.SizeGripStyle = SizeGripStyle.Hide;
            this.StartPosition = FormStartPosition.Manual;
            this.Click += new EventHandler(this.FlowComboBoxDropDown_Click);
            this.Deactivate += new EventHandler(this.FlowComboBoxDropDown_Leave);
            this.ResumeLayout(false);
        }
    }
}
