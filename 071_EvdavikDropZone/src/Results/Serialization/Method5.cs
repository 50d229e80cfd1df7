/*
 * Packs each cluster into a three-character tuple when RangeConvert can encode every count and
 * limit triple. A first pass registers each count and each lower, center and upper triple, keeping
 * the returned code per cluster; after Reset, both validations must pass or the whole histogram
 * falls back to Method4 text.
 */
using System.Collections.Generic;
using System.Xml;

namespace Evdavik.DropZone.Results.Serialization
{
    public class Method5 : Method4
    {
        public override void WriteXml(XmlWriter writer, histogramcluster[] cluster)
        {
            OpenWrite(cluster);
            uint[] las = new uint[cluster.Length];
            for (int i = 0; i < cluster.Length; i++)
            {
                var item = cluster[i];
                rc.ToIntAbsoluteBig(item.absolute);
                las[i] = rc.RegisterABC(item.lowerlimit, item.center, item.upperlimit);
            }

            rc.Reset();

            if (!rc.big.ValidateBig())
            {
                // base.WriteXml calls OpenWrite again, so the fallback starts from a new
                // RangeConvert.
                base.WriteXml(writer, cluster);
                return;
            }

            if (!rc.ValidateHash())
            {
                base.WriteXml(writer, cluster);
                return;
            }

            InnerWrite(5, writer, cluster);
            // These attributes must precede the tuple text; ReadXml restores big and widths
            // through InnerReadClusterStart.
            writer.WriteAttributeString("b64", "true");
            var bigstr = rc.big.ToBigString();
            if (!string.IsNullOrEmpty(bigstr))
                writer.WriteAttributeString("big", bigstr);
            writer.WriteAttributeString("widths", rc.HashString());

            for (int i = 0; i < cluster.Length; i++)
            {
                writer.WriteString(rc.ToClusterTupel(cluster[i].absolute, las[i]));
            }

            writer.WriteEndElement();
        }

        public static bool IsMethod5(XmlNode node)
        {
            var n = node.SelectSingleNode("cdiffcluster");
            if (n == null)
                return false;
            // A true b64 attribute alone marks this layout.
            return XmlReadHelper.ToBool(n.Attributes["b64"]);
        }

        public override IEnumerable<histogramcluster> ReadXml(XmlNode node, double total)
        {
            XmlNode nd = InnerReadClusterStart(node);
            if (rc == null)
                yield break;
            string s = nd.InnerText.Trim();
            // Three characters per cluster; a shorter trailing group is ignored.
            for (int n = 0; n < s.Length; n += 3)
            {
                if (n + 3 > s.Length)
                    break;
                // total is truncated to int here, so 199.7 is passed as 199.
                yield return rc.FromClusterTupel(s, n, (int)total);
            }
        }
    }
}
