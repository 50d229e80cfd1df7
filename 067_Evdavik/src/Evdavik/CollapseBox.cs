/*
 * Designer half of the collapsible panel: it sets font-based scaling, a transparent background and
 * a 156×150 default size, and wires the mouse down, move and up handlers that drive drag-resizing.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik
{
    public partial class CollapseBox : System.Windows.Forms.UserControl {
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        
        private void InitializeComponent() {
            this.SuspendLayout();
            // CollapsableControl
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Name = "CollapsableControl";
            this.Size = new System.Drawing.Size(156, 150);
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.CollapsableControl_MouseDown);
            this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.CollapsableControl_MouseMove);
            this.MouseUp += new System.Windows.Forms.MouseEventHandler(this.CollapsableControl_MouseUp);
            this.ResumeLayout(false);

        }

        #endregion



     
    }
}
