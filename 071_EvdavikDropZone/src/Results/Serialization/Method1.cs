/*
 * Serializes histogram clusters as XML in format 1: WriteXml marks the current element with m="1"
 * and writes one cluster child per entry with absolute, from, to and center in invariant culture,
 * and ReadXml turns each cluster child back into a histogramcluster, lazily as the sequence is
 * enumerated.
 */
using System.Collections.Generic;
using System.Xml;
using Evdavik.Numerics;

namespace Evdavik.DropZone.Results.Serialization
{
	public class Method1 : IWriteMethod
	{
		#region IWriteMethod Members

		public void WriteXml(XmlWriter writer, histogramcluster[] cluster)
		{
			// The attribute goes on the element the caller opened, so it must be written before
			// the child elements.
			writer.WriteAttributeString("m", "1");

            for (int i = 0; i < cluster.Length; i++)
            {
                histogramcluster hc = cluster[i];
                writer.WriteStartElement("cluster");
                writer.WriteAttributeString("absolute", hc.absolute.ToInvariant());
                writer.WriteAttributeString("from", hc.lowerlimit.ToInvariant());
                writer.WriteAttributeString("to", hc.upperlimit.ToInvariant());
                writer.WriteAttributeString("center", hc.center.ToInvariant());
                writer.WriteEndElement();

            }
		}

		public IEnumerable<histogramcluster> ReadXml(XmlNode node)
		{
			foreach (XmlElement xn in node.SelectNodes("cluster"))
				yield return new histogramcluster
				{
					lowerlimit = XmlReadHelper.ToFloat(xn.Attributes["from"]),
					center = XmlReadHelper.ToFloat(xn.Attributes["center"]),
					upperlimit = XmlReadHelper.ToFloat(xn.Attributes["to"]),
					absolute = XmlReadHelper.ToInt(xn.Attributes["absolute"]),
					frequence = XmlReadHelper.ToDouble(xn.Attributes["frequence"])
				};
		}
		/// <summary>
		/// The format is recognized by at least one cluster child, so an empty cluster list is not
		/// detected.
		/// </summary>
		public static bool IsMethod1(XmlNode node)
		{
			return node.SelectNodes("cluster").Count > 0;
		}
		#endregion

	}
}
