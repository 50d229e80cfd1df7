using System.Windows.Forms;

namespace Evdavik.Styles
{
	/// <summary>
	/// List with styler functionality.
	/// <remarks>
	/// Use event InternalPaint to draw the access information.
	/// Since any OnPaint() is sent to the base class by default, DO NOT use Paint Event to draw the access information.
	/// </remarks>
	/// </summary>
	public class StyledComboBox : ComboBox
	{
		public event PaintEventHandler InternalPaint;

		protected override void WndProc(ref Message m)
		{
			if (!DesignMode)
				if (m.Msg == 0xF || m.Msg == 0x85 || m.Msg == 0x14)
				{
					// The control paints itself first, then InternalPaint draws over the result.
					base.WndProc(ref m);
					if (InternalPaint != null)
					{
						using (var g = CreateGraphics())
							InternalPaint(this, new PaintEventArgs(g, Bounds));
					}
					// Returning here stops the message from being passed to base.WndProc a
					// second time.
					return;
				}
			base.WndProc(ref m);
		}
	}
}
