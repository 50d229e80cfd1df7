/*
 * Builds the self-rating form in code: four labelled sliders, one per row, exposed as read-only
 * fields so the node can read and set their positions.
 */
using System.Drawing;
using System.Windows.Forms;

using Evdavik.BaseCtrl;

namespace norlebex.Rating
{
	/// <summary>
	/// Form of the self-rating node: four sliders 0..4 (SelfRatingNode maps them inverted to the
	/// scores 5..1).
	/// </summary>
	public class SelfRating : BaseControl
	{
		public readonly TrackBar Erfolgspotentialrating;
		public readonly TrackBar Bankenrating;
		public readonly TrackBar Branchenrating;
		public readonly TrackBar Risiken;

		public SelfRating()
		{
			AutoScroll = true;
			Erfolgspotentialrating = Slider("Erfolgspotentialrating", 0);
			Bankenrating = Slider("Bankenrating", 1);
			Branchenrating = Slider("Branchenrating", 2);
			Risiken = Slider("Risiken", 3);
		}

		TrackBar Slider(string title, int row)
		{
			Controls.Add(new Label { Text = title, Location = new Point(16, 24 + row * 64), Size = new Size(200, 24), BackColor = Color.Transparent });
			// With a row step of 64 the slider sits 8 pixels above its label, e.g. row 2 gives
			// label y 152 and slider y 144. The slider's Name is the title text.
			var t = new TrackBar { Name = title, Minimum = 0, Maximum = 4, TickFrequency = 1, LargeChange = 1, Location = new Point(224, 16 + row * 64), Size = new Size(240, 45), BackColor = BaseColors.Background };
			Controls.Add(t);
			return t;
		}
	}
}
