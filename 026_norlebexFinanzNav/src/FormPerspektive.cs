using System.Drawing;
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using norlebex.FinanzNav.definition;

namespace norlebex.FinanzNav
{
	/// <summary>
	/// Page of one soft-facts perspective: a header label (template for the perspective tabs the
	/// node puts in its place) and one FormFrageGruppe per question group, stacked below it.
	/// </summary>
	public class FormPerspektive : BaseControl
	{
		public readonly Label Header = new Label
		{
			Location = new Point(4, 4), Size = new Size(140, 22), TextAlign = ContentAlignment.MiddleCenter,
			BackColor = Color.LightSteelBlue, ForeColor = Color.Black, UseMnemonic = false,
		};

		public FormPerspektive(Perspektive p)
		{
			Header.Text = p.title;
			Controls.Add(Header);
			int y = Header.Bottom + 8;
			foreach (FrageGruppe g in p.gruppen ?? new FrageGruppe[0])
			{
				var fg = new FormFrageGruppe(g) { Location = new Point(4, y) };
				Controls.Add(fg);
				y += fg.Height + 4;
			}
		}
	}
}
