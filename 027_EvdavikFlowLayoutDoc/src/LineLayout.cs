/*
 * Stacks a Panel's child controls vertically, each placed at the left padding plus its left
 * margin, below the previous control and its margins. AutoSize children are capped to the panel
 * width less AutoScrollMargin.Width and 6, then take their preferred size.
 */
using System.Windows.Forms;
using System.Drawing;
using System.Windows.Forms.Layout;

namespace Evdavik.FlowLayoutDoc {
	public class LineLayout : LayoutEngine {
		public override bool Layout(object container, LayoutEventArgs layoutEventArgs) {
			Panel panel = container as Panel;
			Size ConSize = panel.ClientSize;
			Point Location = new Point(panel.Padding.Left, panel.Padding.Top);

			foreach (Control control in panel.Controls) {
				Location.Offset(control.Margin.Left, control.Margin.Top);
				control.Location = Location;
        if (control.AutoSize)
        {
          control.MaximumSize = new Size(ConSize.Width - panel.AutoScrollMargin.Width - 6, 0);
				  control.Size = control.GetPreferredSize(ConSize);
        }
				Location.X = panel.Padding.Left;
				Location.Y += (control.Height + control.Margin.Bottom);
			}
			return panel.AutoSize;
		}
	} // LineLayout
}
