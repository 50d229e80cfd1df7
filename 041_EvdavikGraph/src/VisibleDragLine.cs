/*
 * Shows a dragged line by adding it to the layer's draw-on-top list, and repaints the area under
 * its path after mapping the path to control coordinates.
 */
using System.Xml.Serialization;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Evdavik.Boxes;

namespace Evdavik.Graph
{
	public class VisibleDragLine
	{
		protected LineDragObject m_line;
		protected GraphControl m_control;

		public VisibleDragLine(LineDragObject line, GraphControl control)
		{
			m_line = line;
			m_control = control;
		}
		
		public void Invalidate()
		{
			GraphicsPath p = m_line.Path;
			p.Transform(m_control.Transform);
			using (Region r = new Region(p))
			{
				m_control.Invalidate(r);
			}
		}

		public void Show()
		{
			m_control.Layer.m_drawontop.Add(m_line);
			Invalidate();
		}
		public void Hide()
		{
			Invalidate();
			m_control.Layer.m_drawontop.Remove(m_line);
		}

		/// <summary>
		/// Invalidating before and after moving the end repaints both the old and the new line.
		/// </summary>
		public void MoveEnd(PointF pt)
		{
			Invalidate();
			m_line.end = pt;
			Invalidate();
		}
	}
}
