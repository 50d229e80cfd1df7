/*
 * Writes histogram clusters as text in a cdiffcluster element and reads them back. The
 * RangeConvert in rc, built from the clusters' span on writing or from the start and step
 * attributes on reading, turns each limit into an integer offset and back. Method3 and Method5
 * reuse these helpers, so rc is per-instance state carried through one write or read.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml;
using Evdavik.Numerics;

namespace Evdavik.DropZone.Results.Serialization
{
    public class Method4 : IWriteMethod
    {
        protected RangeConvert rc;

        public Method4()
        {
        }

        /// <summary>
        /// Needs at least one cluster; the span is first lower to last upper limit, covering every
        /// limit only if clusters ascend. Start 0, end 10 gives step 10 / Granularity; equal ends
        /// become span 1, avoiding step zero.
        /// </summary>
        protected void OpenWrite(histogramcluster[] cluster)
        {
            float start = cluster[0].lowerlimit;
            float end = cluster.Last().upperlimit;
            if (start == end)
                end = start + 1;
            float step = (end - start) / RangeConvert.Granularity;
            rc = new RangeConvert(start, step);
        }

        /// <summary>
        /// Must follow OpenWrite, since it reads rc; leaves cdiffcluster open so callers add
        /// attributes, then text, then close it.
        /// </summary>
        protected void InnerWrite(int method, XmlWriter writer, histogramcluster[] cluster)
        {
            writer.WriteAttributeString("m", method.ToString());
            writer.WriteStartElement("cdiffcluster");
            writer.WriteAttributeString("start", rc.start.ToInvariant());
            writer.WriteAttributeString("step", rc.step.ToInvariant());
        }

        public virtual void WriteXml(XmlWriter writer, histogramcluster[] cluster)
        {
            OpenWrite(cluster);
            InnerWrite(4, writer, cluster);
            // These line breaks are what ReadXml splits records on.
            writer.WriteWhitespace("\r\n");
            for (int n = 0; n < cluster.Length; n++)
            {
                histogramcluster c = cluster[n];
                writer.WriteString(c.absolute.ToInvariant());
                writer.WriteString(";");
                writer.WriteString(rc.ToIntDiff(c.lowerlimit).ToInvariant());
                writer.WriteString(";");
                writer.WriteString(rc.ToIntDiff(c.center).ToInvariant());
                writer.WriteString(";");
                writer.WriteString(rc.ToIntDiff(c.upperlimit).ToInvariant());
                writer.WriteWhitespace("\r\n");
            }
            writer.WriteEndElement();
        }

        public static bool IsMethod4(XmlNode node)
        {
            var n = node.SelectSingleNode("cdiffcluster");
            if (n == null)
                return false;
            if (XmlReadHelper.ToBool(n.Attributes["b64"]))
                return false;

            // The semicolon separators distinguish this layout from Method3.
            return n.InnerText.Contains(";");
        }

        protected XmlNode InnerReadClusterStart(XmlNode histogramnode)
        {
            var n = histogramnode.SelectSingleNode("cdiffcluster");
            if (n != null)
            {
                var start = XmlReadHelper.ToFloat(n.Attributes["start"]);
                var step = XmlReadHelper.ToFloat(n.Attributes["step"]);
                // rc is built only when start and step parse and step is nonzero; missing big or
                // widths attributes pass null.
                if (!double.IsNaN(start) && !double.IsNaN(step) && step != 0)
                {
                    rc = new RangeConvert(
                        XmlReadHelper.ToFloat(n.Attributes["start"]),
                        XmlReadHelper.ToFloat(n.Attributes["step"])
                    );
                    rc.big.FromBigString(n.Attributes["big"]?.Value);
                    rc.FromHashString(n.Attributes["widths"]?.Value);
                }
            }
            return n;
        }
        public virtual IEnumerable<histogramcluster> ReadXml(XmlNode histogramnode, double total)
        {
            XmlNode nd = InnerReadClusterStart(histogramnode);
            if (rc == null || nd == null)
                yield break;
            // One record per line, "absolute;lower;center;upper"; each line must hold four fields.
            string[] lines = nd.InnerText.Split("\r\n ".ToCharArray(), System.StringSplitOptions.RemoveEmptyEntries);
            foreach (string line in lines)
            {
                string[] ziffern = line.Split(";".ToCharArray(), System.StringSplitOptions.RemoveEmptyEntries);
                histogramcluster cluster = new histogramcluster();
                // A field that fails to parse leaves its member at its default, absolute at 0.
                int.TryParse(ziffern[0], NumberStyles.Any, NumberFormatInfo.InvariantInfo, out cluster.absolute);
                if (int.TryParse(ziffern[1], NumberStyles.Any, NumberFormatInfo.InvariantInfo, out int tempI))
                    cluster.lowerlimit = rc.ToFloatDiff(tempI);
                if (int.TryParse(ziffern[2], NumberStyles.Any, NumberFormatInfo.InvariantInfo, out tempI))
                    cluster.center = rc.ToFloatDiff(tempI);
                if (int.TryParse(ziffern[3], NumberStyles.Any, NumberFormatInfo.InvariantInfo, out tempI))
                    cluster.upperlimit = rc.ToFloatDiff(tempI);
                cluster.frequence =  cluster.absolute / total;
                if (cluster.IsValidInterval)
                    yield return cluster;
            }
        }
    }
}
