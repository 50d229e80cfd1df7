/*
 * Writes each histogram cluster as one "cl" element whose count and three limits are
 * invariant-culture attributes, and reads them back in document order. IsMethod0 recognises this
 * layout by the presence of any "cl" child.
 */
using System.Collections.Generic;
using System.Xml;
using Evdavik.Numerics;

namespace Evdavik.DropZone.Results.Serialization
{
    public class Method0 : IWriteMethod
    {
        public void WriteXml(XmlWriter writer, histogramcluster[] cluster)
        {
            // The layout marker goes on the element the caller has open, so it must be written
            // before any child element starts.
            writer.WriteAttributeString("m", "-2");
            for (int n = 0; n < cluster.Length; n++)
            {
                histogramcluster c = cluster[n];
                writer.WriteStartElement("cl");
                writer.WriteAttributeString("a", c.absolute.ToInvariant());
                writer.WriteAttributeString("f", c.lowerlimit.ToInvariant());
                writer.WriteAttributeString("t", c.upperlimit.ToInvariant());
                writer.WriteAttributeString("c", c.center.ToInvariant());
                writer.WriteEndElement();
            }
        }

        public IEnumerable<histogramcluster> ReadXml(XmlNode node, double total)
        {
            foreach (XmlElement nd in node.SelectNodes("cl"))
            {
                histogramcluster x = new histogramcluster
                {
                    lowerlimit = XmlReadHelper.ToFloat(nd.Attributes["f"]),
                    center = XmlReadHelper.ToFloat(nd.Attributes["c"]),
                    upperlimit = XmlReadHelper.ToFloat(nd.Attributes["t"]),
                    absolute = XmlReadHelper.ToInt(nd.Attributes["a"])
                };
                // Division is in floating point because total is a double: 5 of 200 gives 0.025,
                // and a total of 0 gives infinity or NaN.
                x.frequence = x.absolute / total;
                yield return x;
            }
        }

        public static bool IsMethod0(XmlNode node)
        {
            return node.SelectNodes("cl").Count > 0;
        }
    }
}
