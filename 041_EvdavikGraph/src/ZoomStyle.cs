/*
 * Holds a zoom style text and a minimum zoom, both XML-serialized, and raises ZoomModified when
 * the minimum changes.
 */
using System.Xml.Serialization;

namespace Evdavik.Graph
{
public class ZoomStyle
{
	private float m_MinZoom;

	public event ZoomModifiedHandler ZoomModified;
	public delegate void ZoomModifiedHandler();

	[XmlAttribute]
	public float MinZoom
	{
		get { return m_MinZoom; }
		set
		{
			// Setting an equal value raises nothing.
			if (m_MinZoom != value)
			{
				m_MinZoom = value;
				if (ZoomModified != null) ZoomModified();
			}
		}
	}

	[XmlText]
	public string Style;
	
}
}
