/*
 * Variant of the Method4 layout that stores each cluster as four short base64 codes in the
 * cdiffcluster text, with no separators. Writing sets up rc through OpenWrite, then InnerWrite
 * opens the element; reading relies on InnerReadClusterStart to rebuild rc from the stored start
 * and step.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace Evdavik.DropZone.Results.Serialization
{
    public class Method3 : Method4
    {
        public Method3()
        {
        }
        public override void WriteXml(XmlWriter writer, histogramcluster[] cluster)
        {
            OpenWrite(cluster);
            InnerWrite(3, writer, cluster);
            // Written after InnerWrite so it lands on cdiffcluster, and before any text, since
            // XmlWriter rejects attributes once content has started.
            writer.WriteAttributeString("absdiff", "true");
            for (int n = 0; n < cluster.Length; n++)
            {
                writer.WriteString(rc.ToBase64(rc.ToIntAbsolute(cluster[n].absolute)));
                writer.WriteString(rc.ToBase64(rc.ToIntDiff(cluster[n].lowerlimit)));
                writer.WriteString(rc.ToBase64(rc.ToIntDiff(cluster[n].center)));
                writer.WriteString(rc.ToBase64(rc.ToIntDiff(cluster[n].upperlimit)));
            }
            writer.WriteEndElement();
        }

        public static bool IsMethod3(XmlNode node)
        {
            var n = node.SelectSingleNode("cdiffcluster");
            if (n == null)
                return false;
            if (XmlReadHelper.ToBool(n.Attributes["b64"]))
                return false;

            // No semicolons separates this from Method4, and a true b64 separates it from Method5.
            return !n.InnerText.Contains(";");
        }

        public override IEnumerable<histogramcluster> ReadXml(XmlNode node, double total)
        {
            XmlNode nd = InnerReadClusterStart(node);
            if (rc == null)
                yield break;
            // Without absdiff the first code is taken as the raw count.
            bool attrdiff = XmlReadHelper.ToBool(nd.Attributes["absdiff"]);

            string s = nd.InnerText.Trim();
            // The reader expects eight characters per cluster, two per value; a shorter trailing
            // group is ignored.
            for (int n = 0; n < s.Length; n += 8)
            {
                if (n + 8 > s.Length)
                    break;

                histogramcluster x = new histogramcluster();
                int intem = rc.FromBase64(s.Substring(n, 2));
                if (attrdiff)
                    x.absolute = rc.FromIntAbsolute(intem);
                else
                    x.absolute = intem;
                x.lowerlimit = rc.ToFloatDiff(rc.FromBase64(s.Substring(n + 2, 2)));
                x.center = rc.ToFloatDiff(rc.FromBase64(s.Substring(n + 4, 2)));
                x.upperlimit = rc.ToFloatDiff(rc.FromBase64(s.Substring(n + 6, 2)));
                x.frequence = x.absolute / total;
                // Clusters failing IsValidInterval are dropped, so fewer clusters may come back
                // than were written.
                if (x.IsValidInterval)
                    yield return x;
            }
        }
    }
}
