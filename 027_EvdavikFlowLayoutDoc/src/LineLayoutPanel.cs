using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.FlowLayoutDoc {
	public class LineLayoutPanel : Panel {
		protected LineLayout layoutEngine;
		private System.ComponentModel.IContainer components;

		public LineLayoutPanel() : base() {
			InitializeComponent();
			this.Margin = new System.Windows.Forms.Padding(3);
		}

		/// <summary>
		/// One LineLayout is created on first use and then reused.
		/// </summary>
		public override System.Windows.Forms.Layout.LayoutEngine LayoutEngine {
			get {
				if (layoutEngine == null)
					layoutEngine = new LineLayout();

				return layoutEngine;
			}
		}

		public override Size GetPreferredSize(Size ProposedSize) {
			if (this.Controls.Count == 0) {
				return base.GetPreferredSize(ProposedSize);
			} else {
				// The preferred height ends at the bottom margin of the last child, which is only
				// right after LineLayout has stacked the children.
				return new Size(ProposedSize.Width, this.Controls[this.Controls.Count - 1].Bottom + this.Controls[this.Controls.Count - 1].Margin.Bottom);
			}
		}

		#region Component Designer generated code
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}
		#endregion

	}
}
