using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace Evdavik.DropZone.Results.Serialization
{
    /// <summary>
    /// Packs each cluster into n + 12 bytes: the low n bytes of absolute, then three 4-byte floats.
    /// The buffer is written as a single base64 text node.
    /// </summary>
    public class Method2 : IWriteMethod
    {
        public void WriteXml(XmlWriter writer, histogramcluster[] cluster)
        {
            writer.WriteAttributeString("m", "2");
            writer.WriteStartElement("c64cluster");
            // Max throws on an empty array, so the cluster array must hold at least one element.
            int n2 = cluster.Max((histogramcluster x) => x.absolute);
            // n is the number of bytes needed for the largest count. For example, n2 = 300 gives
            // log256 of about 1.03, floor 1, so n = 2. A maximum of 0 is treated as 1,
            // which gives a width of one byte.
            int n = 1 + (int)Math.Floor(Math.Log(Math.Max(n2, 1), 256.0));
            byte[] buf = new byte[cluster.Length * (12 + n)];
            int m = 0;
            for (int i = 0; i < cluster.Length; i++)
            {
                // BitConverter is little-endian on the usual platforms. Copying from offset 0
                // therefore takes the low-order bytes of the int.
                Array.Copy(BitConverter.GetBytes(cluster[i].absolute), 0, buf, m, n);
                Array.Copy(BitConverter.GetBytes(cluster[i].lowerlimit), 0, buf, m + n, 4);
                Array.Copy(BitConverter.GetBytes(cluster[i].upperlimit), 0, buf, m + n + 4, 4);
                Array.Copy(BitConverter.GetBytes(cluster[i].center), 0, buf, m + n + 8, 4);
                m += 12 + n;
            }
            writer.WriteAttributeString("a", n.ToString());
            writer.WriteBase64(buf, 0, buf.Length);
            writer.WriteEndElement();
        }

        public static bool IsMethod2(XmlNode node)
        {
            return node.SelectSingleNode("c64cluster") != null;
        }

        /// <summary>
        /// The reader takes absolute from the first n2 bytes of each record, least significant
        /// byte first, and computes frequence from it.
        /// </summary>
        public IEnumerable<histogramcluster> ReadXml(XmlNode node, double total)
        {
            XmlNode nd= node.SelectSingleNode("c64cluster");
            if (nd != null)
            {
                int n2 = XmlReadHelper.ToInt(nd.Attributes["a"]);
                byte[] buf = Convert.FromBase64String(nd.InnerText);
                int n = n2 + 12;
                // A trailing partial record is dropped by the integer division.
                int lines = buf.Length / n;
                int m = 0;
                for (int i = 0; i < lines; i++)
                {
                    histogramcluster x = new histogramcluster
                    {
                        lowerlimit = BitConverter.ToSingle(buf, m + n2),
                        upperlimit = BitConverter.ToSingle(buf, m + n2 + 4),
                        center = BitConverter.ToSingle(buf, m + n2 + 8)
                    };
                    for (int k = 0; k < n2; k++)
                        x.absolute |= buf[m + k] << (8 * k);
                    x.frequence = x.absolute / total;
                    yield return x;
                    m += n;
                }
            }
        }
    }
}
