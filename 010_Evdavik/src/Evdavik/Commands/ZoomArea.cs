/*
 * Named rectangle for a saved zoom position, shaped for XmlSerializer: the rectangle is skipped as
 * a whole and written instead as Name, X, Y, W and H attributes. The coordinate properties read
 * and write the m_rect field directly, so changes made through X, Y, Width or Height show up in
 * Rect.
 */
using System.Drawing;
using System.Xml.Serialization;

namespace Evdavik.Commands
{
    public class ZoomArea
    {
        /// <summary>
        /// The parameterless constructor lets XmlSerializer create instances before it sets the
        /// attribute properties.
        /// </summary>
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

        private string m_name;
        [XmlAttribute()]
        public string Name
        {
            get { return m_name; }
            set { m_name = value; }
        }

        private RectangleF m_rect;
        [XmlIgnore()]
        public RectangleF Rect
        {
            get { return m_rect; }
            set { m_rect = value; }
        }

        [XmlAttribute()]
        public float X
        {
            get { return m_rect.X; }
            set { m_rect.X = value; }
        }

        [XmlAttribute()]
        public float Y
        {
            get { return m_rect.Y; }
            set { m_rect.Y = value; }
        }

        [XmlAttribute("W")]
        public float Width
        {
            get { return m_rect.Width; }
            set { m_rect.Width = value; }
        }

        [XmlAttribute("H")]
        public float Height
        {
            get { return m_rect.Height; }
            set { m_rect.Height = value; }
        }
    }
}
