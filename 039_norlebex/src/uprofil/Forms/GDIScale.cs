using System.Drawing;

namespace norlebex.uprofil.Forms
{
	/// <summary>Screen scaling against the 96 dpi the input forms are laid out for (1.25 at 120 dpi).</summary>
	public static class GDIScale
	{
		static SizeF? s_scale;

		static SizeF Scale
		{
			get
			{
				if (s_scale == null)
					using (var g = Graphics.FromHwnd(System.IntPtr.Zero))
						s_scale = new SizeF(g.DpiX / 96f, g.DpiY / 96f);
				return s_scale.Value;
			}
		}

		public static float Width => Scale.Width;
		public static float Height => Scale.Height;
	}
}
