/*
 * Stores a named rectangle for XML serialization, where the name and the rectangle's four values
 * become attributes, with W and H holding the size.
 */
using System.Drawing;
using System.Xml.Serialization;

namespace Evdavik.Commands
{
	/// <summary>
	/// XML named area data.
	/// </summary>
	public class ZoomArea
	{
		[XmlAttribute]
		public string Name
		{
			get
			{
				return m_name;
			}
			set
			{
				m_name = value;
			}
		}
		private string m_name;

		/// <summary>
		/// Skipped by the serializer; the rectangle travels through X, Y, Width and Height instead.
		/// </summary>
		[XmlIgnore]
		public RectangleF Rect
		{
			get
			{
				return m_rect;
			}
			set
			{
				m_rect = value;
			}
		}
		private RectangleF m_rect;

		public ZoomArea()
		{
		}

		public ZoomArea(RectangleF rect)
		{
			m_rect = rect;
		}

		public ZoomArea(string name, RectangleF rect)
		{
			m_name = name;
			m_rect = rect;
		}

		// pass through for serializer

		[XmlAttribute]
		public float X
		{
			get
			{
				return m_rect.X;
			}
			set
			{
				// m_rect is a field, so setting its X changes the stored struct in place.
				m_rect.X = value;
			}
		}

		[XmlAttribute]
		public float Y
		{
			get
			{
				return m_rect.Y;
			}
			set
			{
				m_rect.Y = value;
			}
		}

		[XmlAttribute("W")]
		public float Width
		{
			get
			{
				return m_rect.Width;
			}
			set
			{
				m_rect.Width = value;
			}
		}

		[XmlAttribute("H")]
		public float Height
		{
			get
			{
				return m_rect.Height;
			}
			set
			{
				m_rect.Height = value;
			}
		}
	}
}
