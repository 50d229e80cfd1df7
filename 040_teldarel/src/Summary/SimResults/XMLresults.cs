/*
 * Writes simulation results to XML and reads them back. ResultsToXml groups results with equal
 * values, writes the first of each group in full and the rest only as a name plus an EqualTo
 * reference; XmlToResults rebuilds them, cloning the referenced result for each reference.
 * ReadResult mirrors the full form written by WriteXml, and ToResultName accepts several name
 * layouts, including the name, period and alt attributes written by WriteName.
 */
namespace Summary.SimResults {
    using Evdavik;
    using Evdavik.Documents;
    using Evdavik.DropZone;
    using Evdavik.Sim;
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Xml;

    public static class XmlHelper {

        /// <summary>
        /// Xml reader equivalent to the Result.WriteXml function (mirror)
        /// </summary>
        public static Result ReadResult(XmlElement xv) {
            // Elements that are absent are left at the Result defaults, except those read through
            // XmlReadHelper.
            var r = new Result();

            r.Name = ReadHelper.ToResultName(xv);
            r.mw = XmlReadHelper.ToDouble(xv.SelectSingleNode("mw"));
            r.mabw = XmlReadHelper.ToDouble(xv.SelectSingleNode("mabw"));
            r.regularsamples = XmlReadHelper.ToInt(xv.SelectSingleNode("regularsamples"));
            r.abortedsamples = XmlReadHelper.ToInt(xv.SelectSingleNode("abortedsamples"));
            r.ReverseNiveau = XmlReadHelper.ToBool(xv.SelectSingleNode("ReverseNiveau"));
            // The histogram needs the total sample count, regular plus aborted.
            int samples = r.regularsamples + r.abortedsamples;
            r.memory = XmlReadHelper.ToLong(xv.SelectSingleNode("memory"));
            // Each figure is stored as an element named after its enum value; the value is taken
            // from the v attribute, or from the element's own content when the attribute is
            // missing.
            foreach (var n in Enum.GetValues(typeof(ResultFigureType))) {
                var fx = xv.SelectSingleNode("" + n);
                if (fx != null)
                    r.Figures[(ResultFigureType)n] = XmlReadHelper.ToDouble(fx.Attributes["v"] ?? fx);
            }
            var h = xv.SelectSingleNode("Histogram");
            if (h != null) {                
                var hst = new histogram();
                r.Histogram = hst;
                hst.ReadXml(h, samples);
            }
            // Quantil elements become Quantile objects; the lower-case quantil elements below hold
            // plain lists of doubles read into a separate array.
            r.quantile = 
                    xv.SelectNodes("Quantil")
                    .Cast<XmlElement>()
                    .Select(x => new Quantil(x)
                 ).ToList();
            var cors =
                    xv.SelectNodes("Correlation")
                    .Cast<XmlElement>()
                    .Select(xc => new Correlation(xc)
                 ).ToList();
            // Correlations and the double quantile array are assigned only when at least one entry
            // was found, so otherwise those fields keep their defaults.
            if (cors.Count>0)
                r.correlations = cors;


            var ql = new List<double>();
            foreach (XmlElement qxv in xv.SelectNodes("quantil")) {
                foreach (XmlElement q in qxv.SelectNodes("double")) {
                    ql.Add(XmlReadHelper.ToDouble(q));
                }
            }
            if (ql.Count > 0)
                r.quantil = ql.ToArray();
            return r;
        }

        public static void WriteXml(this Result r, XmlElement elem) {
            WriteName(elem, r.Name);
            // Numbers are written with invariant formatting so the reader can parse them
            // regardless of locale.
            elem.AddElement("mw", r.mw.ToString(NumberFormatInfo.InvariantInfo));
            elem.AddElement("mabw", r.mabw.ToString(NumberFormatInfo.InvariantInfo));
            elem.AddElement("regularsamples", r.regularsamples.ToString(NumberFormatInfo.InvariantInfo));
            elem.AddElement("abortedsamples", r.abortedsamples.ToString(NumberFormatInfo.InvariantInfo));
            elem.AddElement("ReverseNiveau", r.ReverseNiveau.ToString(CultureInfo.InvariantCulture));
            elem.AddElement("memory", r.memory.ToString());
            foreach (var fx in r.Figures.Items)
                elem.AddElement(fx.key.ToString()).SetAttribute("v", fx.value.ToString(NumberFormatInfo.InvariantInfo));
            if (r.Histogram != null)
                elem.AppendChild(XmlConverter.ObjectToXMLElement(elem.OwnerDocument, r.Histogram, "Histogram", false));

            if (r.quantile != null)
                foreach (var q in r.quantile) {
                    var qx = elem.AddElement("Quantil");
                    qx.SetAttribute("niveau", q.niveau.ToString(NumberFormatInfo.InvariantInfo));
                    qx.SetAttribute("wert", q.value.ToString(NumberFormatInfo.InvariantInfo));
                    qx.SetAttribute("cvar", q.cvar.ToString(NumberFormatInfo.InvariantInfo));
                }
            if (r.correlations != null)
                foreach (var c in r.correlations) {
                    var cx = elem.AddElement("Correlation");
                    cx.SetAttribute("Name", c.Name);
                    cx.SetAttribute("year", c.period.ToString());
                    cx.SetAttribute("alt", c.alt.ToString());
                    cx.SetAttribute("coefficient", c.coefficient.ToString(NumberFormatInfo.InvariantInfo));

                }
        }

        /// <summary>
        /// Writes only this result's name and a child EqualTo holding the other result's name; the
        /// values are recovered on reading by cloning that result.
        /// </summary>
        public static void WriteXml(this Result r, XmlElement elem, Result EqualTo) {
            WriteName(elem, r.Name);
            var x = elem.OwnerDocument.CreateElement("EqualTo");
            WriteName(x, EqualTo.Name);
            elem.AppendChild(x);
        }

        public static void WriteName(XmlElement elem, ResultName name) {
            var a = elem.OwnerDocument.CreateAttribute("name");
            a.Value = name.Name;
            elem.Attributes.Append(a);
            a = elem.OwnerDocument.CreateAttribute("period");
            a.Value = name.Period.ToString();
            elem.Attributes.Append(a);
            a = elem.OwnerDocument.CreateAttribute("alt");
            a.Value = name.Alternative.ToString();
            elem.Attributes.Append(a);
        }

        /// <summary>
        /// Results whose values the comparer finds equal share one group number, assigned in order
        /// of first appearance.
        /// </summary>
        public static void ResultsToXml(this Findings findings, XmlElement doc) {
            if (findings.Result == null) return;
            var comp = new SummaryValueComparer();
            var l = new List<EqualResult>();
            var nGroup = 0;
            foreach (var group in findings.Result.GroupBy(x => x, comp)) {
                l.AddRange(
                    group.Select(x =>
                    new EqualResult()
                    {
                        Group = nGroup,
                        Member = (ResultName)x.Name,
                        Result = x
                    }));
                nGroup++;
            }

            // Sorting by name fixes the write order; within a group the first result in that order
            // is written in full, so its element precedes every EqualTo that points to it, and the
            // reader finds it already added.
            l.Sort((x, y) => x.Member.CompareTo(y.Member));
            var written = new Result[nGroup];
            for (var i = 0; i < l.Count; i++) {
                var x = doc.OwnerDocument.CreateElement("result");

                if (written[l[i].Group] != null) {
                    l[i].Result.WriteXml(x, written[l[i].Group]);
                } else {
                    l[i].Result.WriteXml(x);
                    written[l[i].Group] = l[i].Result;
                }
                doc.AppendChild(x);
            }
        }

        /// <summary>
        /// Relies on referenced results appearing earlier in the document; an EqualTo whose target
        /// has not yet been read throws InvalidOperationException.
        /// </summary>
        public static void XmlToResults(this Findings findings, XmlElement doc) {
            foreach (XmlElement rx in doc.SelectNodes("result")) {
                var x = rx.SelectSingleNode("EqualTo");
                if (x != null) {
                    var child = ReadHelper.ToResultName(rx);
                    var base1 = ReadHelper.ToResultName(x);
                    var baseresult = findings.Result[base1];
                    if (baseresult == null)
                        throw new InvalidOperationException($"invalid file, Equal To {base1} reference not found");
                    var r = baseresult.Clone(child);
                    findings.Result.Add(r.Name, r);
                } else {
                    var r = ReadResult(rx);
                    findings.Result.Add(r.Name, r);
                }
            }
        }

    }
}

namespace Evdavik.Sim {
    using Evdavik.DropZone;
    using System.Xml;

    /// <summary>
    /// Pairs a result with its name and the group of equal-valued results it belongs to, for
    /// sorting before writing.
    /// </summary>
    class EqualResult {
        public int Group { get; set; }
        public ResultName Member { get; set; }

        public Result Result { get; set; }
    }
    public static class ReadHelper {

        /// <summary>
        /// Tries a child Name element first: with a Name attribute it takes period from a period or
        /// year attribute or a period child (0 if none) and alternative from an attribute;
        /// otherwise it splits the text on underscores. Then the name, period and alt attributes
        /// are tried, then a Name attribute split the same way. With none of these the default
        /// ResultName is returned.
        /// </summary>
        public static ResultName ToResultName(this XmlNode elem) {
            var naw = elem.SelectSingleNode("Name");
            if (naw != null) {
                if (naw.Attributes["Name"] != null) {
                    var nm = naw.Attributes["Name"].Value.ToString();
                    var per = (naw.Attributes["period"] ??
                        naw.Attributes["year"]) ??
                        (XmlNode)naw.SelectSingleNode("period");
                    return new ResultName(nm,
                        per == null ? 0 : XmlReadHelper.ToInt(per),
                        XmlReadHelper.ToInt(naw.Attributes["alternative"])
                        );
                } else {
                    var x = naw.InnerText
                        .Split('_');
                    // Only exactly three parts with numeric second and third parts are split:
                    // "Umsatz_3_1" gives Umsatz, 3, 1, while "GKR_ROCE_2_0" has four parts and is
                    // kept whole with period and alternative 0.
                    if (x.Length == 3 && int.TryParse(x[1], out int y) && int.TryParse(x[2], out int z))
                        return new ResultName(x[0], y, z);
                    else
                        return new ResultName(naw.InnerText, 0, 0);
                }
            } else if (elem.Attributes["name"] != null)
                return new ResultName(
                    elem.Attributes["name"].Value,
                        XmlReadHelper.ToInt(elem.Attributes["period"]),
                        XmlReadHelper.ToInt(elem.Attributes["alt"])
                 );
            else if (elem.Attributes["Name"] != null) {
                var x = elem.Attributes["Name"].Value.Split('_');
                if (x.Length == 3 && int.TryParse(x[1], out int y) && int.TryParse(x[2], out int z))
                    return new ResultName(x[0], y, z);
                else
                    return new ResultName(elem.Attributes["Name"].Value, 0, 0);
            }
            return default(ResultName);
        }
    }
}
