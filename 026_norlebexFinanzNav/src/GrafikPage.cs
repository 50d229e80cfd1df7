/*
 * Options page with one colour button each for ChartRenderInfo's from, to and frame colours. Each
 * button shows its colour as BackColor and keeps the chosen value in Tag. Apply copies the three
 * Tags back into ChartRenderInfo.
 */
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Render;

namespace norlebex.FinanzNav
{
	/// <summary>
	/// Options page "IKGrafik": the look of the charts on screen (background gradient from/to and
	/// frame colour of ChartRenderInfo); OK/Apply sets them.
	/// </summary>
	public class GrafikPage : UserControl
	{
		private readonly Button m_from, m_to, m_frame;

		public GrafikPage(IFormOptions form)
		{
			m_from = Add("Hintergrund links", ChartRenderInfo.FromColor, 8);
			m_to = Add("Hintergrund rechts", ChartRenderInfo.ToColor, 38);
			m_frame = Add("Rahmen", ChartRenderInfo.FrameColor, 68);
			// The handler applies only when it receives true.
			if (form != null) form.ApplyClicked += bOK => { if (bOK) Apply(); };
		}

		private Button Add(string text, Color c, int y)
		{
			Controls.Add(new Label { Text = text, Left = 8, Top = y + 4, AutoSize = true });
			// Tag keeps the colour as read, even an empty one, which is only shown as the control
			// colour; an untouched empty colour stays empty after Apply.
			var b = new Button { Left = 160, Top = y, Width = 80, BackColor = c.IsEmpty ? SystemColors.Control : c, Tag = c };
			// The dialog starts from the shown colour, and only OK updates both BackColor and Tag.
			b.Click += (s, e) =>
			{
				using (var d = new ColorDialog { Color = b.BackColor })
					if (d.ShowDialog(this) == DialogResult.OK) { b.BackColor = d.Color; b.Tag = d.Color; }
			};
			Controls.Add(b);
			return b;
		}

		public void Apply()
		{
			ChartRenderInfo.FromColor = (Color)m_from.Tag;
			ChartRenderInfo.ToColor = (Color)m_to.Tag;
			ChartRenderInfo.FrameColor = (Color)m_frame.Tag;
		}
	}
}
