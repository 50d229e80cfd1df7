/*
 * Turns a small HTML-like markup string into a FlowLayoutDocument. The input is parsed as XML,
 * wrapped in an html root when needed, and the tree is walked recursively. Each element copies the
 * inherited format and adjusts it for b, i, u, super, sub and inline style attributes, and text
 * nodes become text elements in the current paragraph. A p element closes the current paragraph
 * before and after its content. The document under construction is kept in a field, and each Parse
 * call starts a new one.
 */
using System;
using System.Linq;
using System.Xml;
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{
    public class FlowParser:IFlowParser
    {
        protected string m_html;
        protected FlowLayoutDocument fdoc;

        public FlowLayoutDocument Parse(string html)
        {
            m_html = html;
            // The check is case-sensitive and does not skip leading whitespace; any other input
            // gets a root so the XML parser sees a single document element, and it must still be
            // well-formed XML or LoadXml throws.
            if (!html.StartsWith("<html"))
                html = string.Format("<html>{0}</html>", html);
            XmlDocument xdoc = new XmlDocument();
            // With no resolver, external entities and DTDs are not fetched during loading.
            xdoc.XmlResolver = null;
            xdoc.LoadXml(html);
            var root = xdoc.DocumentElement;

            // Base format for the whole document, with 2-unit top and bottom margins and an 8.25
            // font size, which tags and styles then refine.
            CellFormat fmwt = new CellFormat(); // Global
            fmwt.TopMargin = 2;
            fmwt.BottomMargin = 2;
            fmwt.fontsize = 8.25f;

            fdoc = new FlowLayoutDocument();
            fdoc.BeginParagraph();

            CreateItems(root, fmwt);

            fdoc.EndParagraph();
            
            return fdoc;
        }

        public string HtmlSource => m_html;

        protected void CreateItems(XmlNode xml, CellFormat cf)
        {

            // Only plain text nodes produce output; comments, CDATA sections and other node types
            // are passed over.
            if (xml.NodeType == XmlNodeType.Text)
            {
                fdoc.AddText(xml.InnerText, cf, false);
            }
            else if(xml.NodeType == XmlNodeType.Element)
            {
                var elt  = (XmlElement)xml;

                // Each element works on its own copy, so its formatting reaches only its
                // descendants and the parent's format is unchanged afterwards.
                CellFormat fmm = new CellFormat(cf); // Local
                switch (elt.Name.ToLower())
                {
                    case "b":
                        fmm.Bold = true;
                        break;
                    case "i":
                        fmm.Italic = true;
                        break;
                    case "u":
                        fmm.Underline = true;
                        break;
                    case "super":
                        fmm.SetSuperscript(true);
                        break;
                    case "sub":
                        fmm.SetSubscript(true);
                        break;
                    case "p":
                        // Closing and reopening around the p content gives that content a
                        // paragraph of its own; EndParagraph discards the empty paragraphs this
                        // produces.
                        fdoc.EndParagraph();
                        fdoc.BeginParagraph();
                        break;
                }

                AnalyseHTMLStyle(elt, fmm);

                foreach (XmlNode node in elt.ChildNodes)
                {
                    CreateItems(node, fmm);
                }

                if (elt.Name.ToLower() == "p")
                {
                    fdoc.EndParagraph();
                    fdoc.BeginParagraph();
                }
            }
        }

        protected void AnalyseHTMLStyle(XmlElement xml, CellFormat cf)
        {
            string style = xml.GetAttribute("style");
            // GetAttribute returns an empty string when the attribute is missing, so elements
            // without a style skip parsing.
            if (style != "")
            {
                // Analyse CSS from html
                string[] props = style.Split(';');
                foreach (var prop in props)
                {
                    int sep = prop.IndexOf(':');
                    // The check sep > 0 skips declarations with no colon or an empty key, and only
                    // the first colon splits the key from the value.
                    if (sep > 0)
                    {
                        string key = prop.Substring(0, sep).Trim();
                        string value = prop.Substring(sep + 1).Trim();
                        if (key != "" && value != "")
                        {
                            switch (key.ToLower())
                            {
                                case "font-family":
                                    cf.fontname = value;
                                    break;
                                case "font-size":
                                    float psize;
                                    // Only plain numbers are accepted, with '.' as the decimal
                                    // separator in any culture; "10.5" sets 10.5, while "12px"
                                    // fails to parse and leaves the inherited size.
                                    if (float.TryParse(value, System.Globalization.NumberStyles.Number,
                                        System.Globalization.NumberFormatInfo.InvariantInfo, out psize))
                                    {
                                        cf.fontsize = psize;
                                    }
                                    break;
                                case "color":
                                    Color c = ConvertColor(value);
                                    // Unrecognised colours come back empty and leave the inherited
                                    // colour in place.
                                    if (!c.IsEmpty)
                                    {
                                        cf.textcolor = c;
                                    }
                                    break;
                            }
                        }
                    }
                }
            }
        }


        protected Color ConvertColor(string source)
        {
            Color c = Color.FromName(source);
            // An unknown name gives a colour whose ARGB value is zero, which triggers the hex
            // fallback.
            if (c.ToArgb() == 0)
            {
                c = Color.Empty;
                int i;
                // Only the six-digit #RRGGBB form is accepted; "FF" is prefixed so the eight hex
                // digits read as a 32-bit value with full alpha, so "#102030" becomes opaque red
                // 16, green 32, blue 48.
                if (source.StartsWith("#") && source.Length == 7)
                {
                    if (int.TryParse("FF" + source.Substring(1), System.Globalization.NumberStyles.HexNumber,
                        System.Globalization.NumberFormatInfo.InvariantInfo, out i))
                        c = Color.FromArgb(i);
                }
            }
            return c;
        }


    }
}
