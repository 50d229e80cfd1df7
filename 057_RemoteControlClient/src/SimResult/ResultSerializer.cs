/*
 * Reads simulation results from XML. LoadFindings loads a file and hands its Simulationsergebnisse
 * element to XmlToObject, while _ReadHistogram rebuilds the histogram of a Summary from a
 * histogram node. _ReadHistogram accepts four cluster encodings and appends them, in a fixed
 * order, into one list: full cluster elements, short cl elements, cdiffcluster text or base64
 * records, and c64cluster binary records. Only full cluster elements carry their own frequence;
 * every other form computes it as absolute divided by the total passed in.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using Evdavik.DropZone;
using Evdavik.Sim;
using System.Windows.Forms;
using System.Runtime.Remoting.Lifetime;

namespace RemoteControlClient.SimResult
{
    public partial class ResultSerializer
    {
        public Evdavik.Sim.Findings LoadFindings(string filename)
        {
            XmlDocument xh = new XmlDocument();
            // With no resolver, external DTDs or entities referenced by the file are not fetched
            // while loading.
            xh.XmlResolver = null;
            xh.Load(filename);
            // The // path matches the element at any depth and takes the first one; if there is
            // none, null is cast and passed on.
            return XmlToObject((XmlElement)xh.SelectSingleNode("//Simulationsergebnisse"));
        }
        /// <summary>
        /// total is the divisor for every derived frequence; since the division is in double, a
        /// total of zero yields Infinity or NaN instead of an exception.
        /// </summary>
        public void _ReadHistogram(XmlNode xh, Evdavik.DropZone.Summary v, double total)
        {
            histogram histogram = new histogram();
            v.Histogram = histogram;

            histogram.skipzeros = XmlReadHelper.ToBool(xh.SelectSingleNode("skipzeros"));
            histogram.Scale.ClusterWidth = XmlReadHelper.ToDouble(xh.SelectSingleNode("DefaultClusterWidth"));

            List<histogramcluster> clusters = new List<histogramcluster>();
            // Full form: every field, frequence included, is read from its own attribute.
            foreach (XmlElement c in xh.SelectNodes("cluster"))
            {
                histogramcluster cluster = new histogramcluster();
                cluster.lowerlimit = XmlReadHelper.ToFloat(c.Attributes["from"]);
                cluster.center = XmlReadHelper.ToFloat(c.Attributes["center"]);
                cluster.upperlimit = XmlReadHelper.ToFloat(c.Attributes["to"]);
                cluster.absolute = XmlReadHelper.ToInt(c.Attributes["absolute"]);
                cluster.frequence = XmlReadHelper.ToDouble(c.Attributes["frequence"]);
                clusters.Add(cluster);
            }
            // Short form with one-letter attributes; frequence is derived, so a=5 with total 20
            // gives 0.25.
            foreach (XmlElement c in xh.SelectNodes("cl"))
            {
                histogramcluster cluster = new histogramcluster();
                cluster.lowerlimit = XmlReadHelper.ToFloat(c.Attributes["f"]);
                cluster.center = XmlReadHelper.ToFloat(c.Attributes["c"]);
                cluster.upperlimit = XmlReadHelper.ToFloat(c.Attributes["t"]);
                cluster.absolute = XmlReadHelper.ToInt(c.Attributes["a"]);
                cluster.frequence = cluster.absolute / total;
                clusters.Add(cluster);
            }
            var xCdiffCluster = xh.SelectSingleNode("cdiffcluster");
            if (xCdiffCluster != null)
            {
                // In both cdiffcluster forms the limits are stored as integers and turned back
                // into floats by a RangeConvert built from the start and step attributes.
                var rc = new RangeConvert(XmlReadHelper.ToFloat(xCdiffCluster.Attributes["start"]), XmlReadHelper.ToFloat(xCdiffCluster.Attributes["step"]));
                if(!XmlReadHelper.ToBool(xCdiffCluster.Attributes["b64"]))
                {
                    // Records are separated by CR, LF or space, and each one is
                    // absolute;from;center;to with all four fields present.
                    foreach (var l in xCdiffCluster.InnerText.Split("\r\n ".ToCharArray(), StringSplitOptions.RemoveEmptyEntries))
                    {
                        var w = l.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                        var cluster = new histogramcluster();
                        // An unparsable absolute becomes 0, while an unparsable limit below is
                        // simply left unset.
                        int.TryParse(w[0], System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, out cluster.absolute);
                        int tmp;
                        if (int.TryParse(w[1], System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, out tmp))
                            cluster.lowerlimit = rc.ToFloatDiff(tmp);
                        if (int.TryParse(w[2], System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, out tmp))
                            cluster.center = rc.ToFloatDiff(tmp);
                        if (int.TryParse(w[3], System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, out tmp))
                            cluster.upperlimit = rc.ToFloatDiff(tmp);
                        cluster.frequence = cluster.absolute / total;
                        clusters.Add(cluster);
                    }
                }
                else
                {
                    var b64 = xCdiffCluster.InnerText.Trim();
                    // Each record is eight characters holding four two-character base64 numbers
                    // for absolute, from, center and to; for a 20-character string, records start
                    // at 0 and 8 and the last four characters are dropped.
                    for (int i = 0; i < b64.Length; i += 8)
                    {
                        if (i + 8 > b64.Length)
                            break;
                        var cluster = new histogramcluster();
                        cluster.absolute = (int)Base64Converter.FromBase64ToUInt(b64.Substring(i, 2));
                        cluster.lowerlimit = rc.ToFloatDiff((int)Base64Converter.FromBase64ToUInt(b64.Substring(i + 2, 2)));
                        cluster.center = rc.ToFloatDiff((int)Base64Converter.FromBase64ToUInt(b64.Substring(i + 4, 2)));
                        cluster.upperlimit = rc.ToFloatDiff((int)Base64Converter.FromBase64ToUInt(b64.Substring(i + 6, 2)));
                        cluster.frequence = cluster.absolute / total;
                        clusters.Add(cluster);
                    }
                }
            }
            var xC64 = xh.SelectSingleNode("c64cluster");
            if (xC64 != null)
            {
                // a is the byte width of absolute, and each record is a bytes followed by three
                // 4-byte floats, so a=2 gives 14-byte records and 30 bytes give two records with 2
                // bytes ignored.
                int a = XmlReadHelper.ToInt(xC64.Attributes["a"]);
                var bytes = Convert.FromBase64String(xC64.InnerText);
                var blen = a + 4 * 3;
                var vcount = bytes.Length / blen;
                var pos = 0;
                for (int i = 0; i < vcount; i++)
                {
                    var cluster = new histogramcluster();
                    // The leading a bytes of each record hold absolute, least significant byte first.
                    for (int k = 0; k < a; k++)
                        cluster.absolute |= bytes[pos + k] << (8 * k);
                    // Floats are read as lower, upper, then center, an order unlike the other
                    // forms, and in the machine's byte order.
                    cluster.lowerlimit = BitConverter.ToSingle(bytes, pos + a);
                    cluster.upperlimit = BitConverter.ToSingle(bytes, pos + a + 4);
                    cluster.center = BitConverter.ToSingle(bytes, pos + a + 8);
                    cluster.frequence = cluster.absolute / total;
                    clusters.Add(cluster);
                    pos += blen;
                }
            }
            // Clusters keep the order in which the four forms were read and are not sorted by
            // limit.
            histogram.cluster = clusters.ToArray();
            v.Histogram = histogram;
        }
    }
}
