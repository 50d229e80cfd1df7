/*
 * Defines the geometry value types and the chart marker. A marker stores a position and a square
 * hit area, and it links to its data point through two delegates: PropertyToLocation reads a
 * position, and LocationToProperty writes a dragged position back. Start and Stop are empty hooks;
 * only Move forwards anything.
 */
using System;
using System.Drawing;

namespace Evdavik.Curve
{
	public struct GPoint 
	{
		public GPoint(float x, float y)
		{
			X = x;
			Y = y;
		}
		public float X { get; set; }
		public float Y { get; set; }
	}

	public struct GRect
	{
		public GRect(float x, float y, float width)
		{
			X = x;
			Y = y;
			WidthAndHeight = width;
		}
		public float X { get; }
		public float Y { get; }
		public float WidthAndHeight { get; }

	}

	public class ChartMarker
	{
		/// <summary>
		/// A const may refer to a later const; integer division makes this 2.
		/// </summary>
		public const int halfwidth = width / 2;
		public const int width = 5;
		public const int MouseHitExtent = 1;
		public Action<int, GPoint> LocationToProperty { get; set; }
		public Func<int, GPoint> PropertyToLocation { get; set; }

		public Color Color { get; set; }

		public GPoint Location { get; set; }

		/// <summary>
		/// Index des Markers in der Liste der gültigen Marker
		/// </summary>
		public int Index { get; set; }

		public string ToolTipText = "Text";



		/// <summary>
		/// Malbereich
		/// </summary>
		public GRect DrawRectangle
		{
			// The square's corner is at X - 2 and Y + 2, with a side of 5.
			get { return new GRect(Location.X - halfwidth, Location.Y + halfwidth, width); }
		}

		public bool MouseHit(GPoint pt)
		{
			// The hit square extends MouseHitExtent beyond the drawn square, so it is 7 units wide
			// and half-open. For a Location of (10, 10), X and Y hit in the range [7, 14).
			float left = Location.X - halfwidth - MouseHitExtent, top = Location.Y - halfwidth - MouseHitExtent;
			float delta = width + MouseHitExtent * 2;
			return !(pt.X < left || pt.X >= left + delta || pt.Y < top || pt.Y >= top + delta);
		}

		public virtual void Start(GPoint mouseLocation)
		{
		}

		public virtual void Move(GPoint mouseLocation)
		{
			// When no delegate is set, nothing happens. Otherwise the marker's Index tells the
			// owner which data point to update.
			LocationToProperty?.Invoke(Index, mouseLocation);
		}

		public virtual void Stop(GPoint mouseLocation)
		{
		}
	}
}
