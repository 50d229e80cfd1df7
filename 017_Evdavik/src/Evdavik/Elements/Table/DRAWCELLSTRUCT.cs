/*
 * Carries the graphics surface plus the row and column of one cell to draw.
 */
using System.Drawing;

namespace Evdavik.Elements.Table
{
	internal struct DRAWCELLSTRUCT
	{
		public Graphics graphics;
		public int row;
		public int col;
	}
}
