/*
 * Win32 helpers for placing a tooltip window beside its control on the screen that holds that
 * control.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Drawing;

namespace norlebex.Risiken
{
	static class ControlExtensions
	{
		[DllImport("User32.dll")]
		public static extern bool MoveWindow(IntPtr h, int x, int y, int width, int height, bool redraw);

		/// <summary>
		/// Reads the tooltip's non-public Handle by reflection and moves that window without
		/// repainting it.
		/// </summary>
		public static void MoveToolTip(this ToolTip t, int x, int y, int width, int height)
		{
			var w = t.GetType().GetProperty("Handle", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(t);
			MoveWindow((IntPtr)w, x, y, width, height, false);
		}

		/// <summary>
		/// Anchors to the control's top-right corner in screen coordinates, so the control needs a
		/// parent; the tooltip goes below the control unless that plus 5 px would pass the working
		/// area's bottom.
		/// </summary>
		public static void ToolTipPositioning(this ToolTip t, Control associated, Size toolTipSize)
		{
			var righttop = associated.Bounds;
			var availableScreen = associated.Parent.PointToScreen(new Point(righttop.Right, righttop.Top));
			Point toolTipPoint = default(Point);

			var screen = Screen.FromPoint(availableScreen);
			if (availableScreen.Y + associated.Height + toolTipSize.Height + 5 > screen.WorkingArea.Bottom)
			{
				// tooltip above chart
                toolTipPoint.Y = availableScreen.Y - toolTipSize.Height - 3;
            }
			else
			{
				// tooltip below chart
                toolTipPoint.Y = availableScreen.Y + associated.Height;
            }
			// right side
			toolTipPoint.X = availableScreen.X - toolTipSize.Width;
			// If right-aligning would cross the working area's left edge, the tooltip instead
			// starts at the control's right edge.
			if (toolTipPoint.X < screen.WorkingArea.Left)
				toolTipPoint.X = availableScreen.X;


            MoveToolTip(t, toolTipPoint.X, toolTipPoint.Y, toolTipSize.Width, toolTipSize.Height);
		}

        /// <summary>
        /// Converts a control-relative point to coordinates relative to the top-left of the screen
        /// holding the control.
        /// </summary>
        public static Point PointToCurrentScreen(this Control self, Point location)
        {
			var screen = Screen.FromControl(self);
			var point = self.PointToScreen(location);
            return new Point(point.X - screen.Bounds.X, point.Y - screen.Bounds.Y);
        }

	}

}
