namespace Evdavik.BasicApp
{
    public class PathControl : System.Windows.Forms.UserControl
    {
        public delegate void PathClickedEventHandler(object sender, Evdavik.Nodes.NodeID target);

        public event PathClickedEventHandler PathClicked;

        public PathControl()
        {
            InitializeComponent();
        }

        public void OnLinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs args)
        {
            if (PathClicked != null)
                PathClicked(this, (Evdavik.Nodes.NodeID)args.Link.LinkData);
        }

        public void SetItems(System.Collections.Generic.IList<System.Collections.Generic.KeyValuePair<string, Evdavik.Nodes.NodeID>> items)
        {
            while (FlowLayoutPanel1.Controls.Count < items.Count)
            {
                var lbl = new System.Windows.Forms.LinkLabel { AutoSize = true, BackColor = this.BackColor, ForeColor = this.ForeColor, ActiveLinkColor = this.ForeColor, LinkColor = this.ForeColor, LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline, Font = new System.Drawing.Font("Verdana", 8.25f) };
                lbl.LinkClicked += OnLinkClicked;
                FlowLayoutPanel1.Controls.Add(lbl);
            }

            for (int idx = 0; idx < items.Count; idx++)
            {
                System.Collections.Generic.KeyValuePair<string, Evdavik.Nodes.NodeID> item = (System.Collections.Generic.KeyValuePair<string, Evdavik.Nodes.NodeID>)items[idx];
                System.Windows.Forms.LinkLabel lbl = (System.Windows.Forms.LinkLabel)FlowLayoutPanel1.Controls[idx];

                lbl.Text = item.Key;
                lbl.Links.Clear();
                lbl.Links.Add(new System.Windows.Forms.LinkLabel.Link(0, item.Key.Length, item.Value));
            }

            for (int idx = items.Count; idx < FlowLayoutPanel1.Controls.Count; idx++)
            {
                System.Windows.Forms.LinkLabel lbl = (System.Windows.Forms.LinkLabel)FlowLayoutPanel1.Controls[idx];
                lbl.Text = string.Empty;
                lbl.Links.Clear();
            }
        }

        [System.Diagnostics.DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        private System.ComponentModel.IContainer components;

        internal System.Windows.Forms.FlowLayoutPanel FlowLayoutPanel1;

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.FlowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.SuspendLayout();
            // 
            // FlowLayoutPanel1
            // 
            this.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.FlowLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.FlowLayoutPanel1.Name = "FlowLayoutPanel1";
            this.FlowLayoutPanel1.Size = new System.Drawing.Size(206, 32);
            this.FlowLayoutPanel1.TabIndex = 0;
            //
            // PathControl
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.FlowLayoutPanel1);
            this.Margin = new System.Windows.Forms.Padding(0);
            this.Name = "PathControl";
            this.Size = new System.Drawing.Size(206, 32);
            this.ResumeLayout(false);
        }
    }
}
