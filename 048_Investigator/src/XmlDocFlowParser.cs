using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Xml;
using System.Globalization;
using Evdavik.FlowLayoutDoc;


namespace Investigator
{
    /// <summary>XML-Schlüsseldokument HTML Parser</summary>
    public class XmlDocFlowParser : IFlowParser
    {
        /// <summary>Quellseitige HTML Version</summary>
        protected string m_html;
        /// <summary>Rückgabedokument mit Layout</summary>
        protected FlowLayoutDocument fdoc;
        private IFontScaler m_scaler;

        /// <summary>Wird Scaler benötigt wird lazy initialisiert</summary>
        protected IFontScaler Scaler { 
            
            get 
            {
                if (m_scaler == null)
                    m_scaler = new FontScaler();
                return m_scaler;
            }

            set
            {
                m_scaler = value;
            }
        }



        /// <summary>Eingehendes HTML Dokument parsen </summary>
        /// <param name="html">Benötigtes HTML Dokument</param>
        /// <returns>FlowLayoutDocument mit bearbeitetem Layout</returns>
        public FlowLayoutDocument Parse(string html)
        {

            // A null input yields an empty document instead of an exception; an empty string is
            // not caught here and still reaches LoadXml after wrapping.
            if (html == null)
                return new FlowLayoutDocument();

            #region Create HTML input
            // The unwrapped input is kept for HtmlSource, so callers see exactly what they passed,
            // not the wrapped form.
            m_html = html;
            // Input that does not already start with "<html" is wrapped in a single root so that
            // markup with several top-level tags or bare text still parses as XML; LoadXml throws
            // XmlException on malformed markup, so a bad tag aborts the whole parse.
            if (!html.StartsWith("<html"))
                html = string.Format("<html>{0}</html>", html);
            
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(html);
            XmlElement root = doc.DocumentElement;
            #endregion

            #region Traverse all elements and create document (not layout)

            // Base format for the whole document: 2-point top and bottom margins and 10-point
            // text; every element copies from this or from a descendant of it.
            CellFormat cf = new CellFormat();
            cf.TopMargin = 2;
            cf.BottomMargin = 2;
            cf.fontsize = 10f;

            fdoc = new FlowLayoutDocument();
            // A paragraph is opened before the loop so that plain items always have a current
            // paragraph to go into.
            fdoc.BeginParagraph();

            foreach (IFlowElement e in CreateItems(root.ChildNodes.Cast<XmlNode>(),cf))
            {

                #region Paragraph - End last paragraph, next paragarph-container

                // A paragraph element is isolated: the running paragraph is closed, the element is
                // added as its own closed paragraph, and a fresh one is opened for whatever
                // follows.
                if (e is FlowParagraph)
                {
                    fdoc.EndParagraph();
                    fdoc.BeginParagraph(e as FlowParagraph);
                    fdoc.EndParagraph();
                    fdoc.BeginParagraph();
                }

                #endregion

                #region Linefeed - Forced line break at this point
                else
                    if (e.GetType() == typeof(FlowLine))
                {
                    FlowLine flowline = e as FlowLine;
                    fdoc.Current.Add(flowline);
                }


                #endregion

                #region other Items

                else
                {
                    fdoc.AddElement(e);
                }
                
                #endregion

            }
            // Closes the last paragraph, which may be empty when the markup ended with a paragraph
            // element.
            fdoc.EndParagraph();


            #endregion

            return fdoc;

        }

        /// <summary>Quellseitiges Dokument HTML</summary>
        public string HtmlSource{
            
            get{
                return m_html;
            }
        
        }

        #region CreateLine

        /// <summary>Erstellt Parser - Einheit einer XmLTag - Children</summary>
        /// <param name="root">Basisdokument</param>
        /// <param name="cf">Betroffene CellFormat</param>
        /// <returns>Eingabe für Parser</returns>
        public IFlowElement CreateLine(XmlElement root, CellFormat cf)
        {

            ///Check for root element
            if (root == null)
                return null;


            ///Call main function
            return CreateLine(root.ChildNodes.Cast<XmlNode>(), cf);
        }

        /// <summary>Erstellt Parser - Einheit einer XmlNode</summary>
        /// <param name="nodes">Sammlung der XmlNodes</param>
        /// <param name="cf">Betroffene CellFormat</param>
        /// <returns>Eingabe für Parser</returns>
        public IFlowElement CreateLine(IEnumerable<XmlNode> nodes, CellFormat cf)
        {

            // CreateItems returns a materialised list, so the repeated Count() and First() below
            // do not re-parse the nodes.
            IEnumerable<IFlowElement> enumerator = CreateItems(nodes, cf);

            if (enumerator == null) { return null; }

            // With no children, an empty text element still carries a copy of the format, so an
            // empty sub, super or base part keeps its size and style.
            if (enumerator.Count() == 0)
            {

                FlowTextElement fte = new FlowTextElement();
                fte.Format = new CellFormat(cf);
                return fte;
            }

            else if (enumerator.Count() == 1)
                return enumerator.First();

            FlowLine fl = new FlowLine();
            fl.AddRange(enumerator);
            // The line shares the caller's format object rather than a copy; changing it also
            // changes the caller's format.
            fl.Format = cf;

            return fl;

        }

        #endregion



        #region internals

        ///<summary>Initial quick format für Cellformat für XmlElement</summary
        /// <param name="xml">Betroffenes XmlElement für Analyse</param>
        /// <param name="cf">Aktuell betroffener CellFormat</param>
        /// <returns>Rückgabe des änderten CellFormat</returns>
        protected CellFormat QuickFormat(XmlElement xml, CellFormat cf)
        {

            // The inherited format is copied first, so bold, italic, underline or style settings
            // on this element never leak back into the parent or its siblings.
            cf = new CellFormat(cf);

            #region EartlyFormat - BISU-Elements - Switch

            switch (xml.Name.ToLower())
            {
                case "b":
                    cf.Bold = true;
                    break;

                case "i":
                    cf.Italic = true;
                    break;

                case "u":
                    cf.Underline = true;
                    break;

                    #endregion
            }

            #region Analyse - HTML style

            // Inline style runs after the tag switch, so a style value can override what the tag
            // name set, and it always wins over the inherited format.
            AnalyseHTMLStyle(xml, cf);


            #endregion

            return cf;
        }

        /// <summary>Parser CreateItems für einzelne XmlNodes mit Format</summary>
        /// <param name="nodes">Sammlung der XmlNodes</param>
        /// <param name="parentformat">Betroffenes Ur-CellFormat</param>
        /// <returns></returns>
        protected IEnumerable<IFlowElement> CreateItems(IEnumerable<XmlNode> nodes, CellFormat parentformat)
        {

            List<IFlowElement> lst = new List<IFlowElement>();
            foreach (XmlNode node in nodes)
            {
                if (node.NodeType == XmlNodeType.Text)
                {
                    // Only carriage returns and line feeds are trimmed; spaces are kept, so "a
                    // <b>b</b>" keeps the gap between the words.
                    lst.Add(new FlowTextElement(node.InnerText.Trim(new[] { '\r', '\n' }), new CellFormat(parentformat), false));
                   
                }

                else if (node.NodeType == XmlNodeType.Element)
                {
                    XmlElement xmlelement = (XmlElement)node;
                    IFlowElement item = FromXmlTag(xmlelement, parentformat);

                    #region Update with Tooltips and Name

                    if (item != null)
                    {
                        // GetAttribute returns an empty string for a missing attribute, so ToolTip
                        // and Name become empty, not null.
                        item.ToolTip = xmlelement.GetAttribute("ToolTip");
                        item.Name = xmlelement.GetAttribute("Name");

                        if (item.Format == null)
                        {
                            item.Format = new CellFormat(parentformat);
                        }
                        else
                            if (item.Format == parentformat)
                            throw new InvalidOperationException();
                        
                        // The parent link is set only when it is still missing, so a parent chosen
                        // by the element builder is kept.
                        if (item.Format.Parent == null)
                        {
                            item.Format.Parent = parentformat;
                        }
                        
                        lst.Add(item);
                    }

                    #endregion

                }
            }

            return lst;
        }
        #endregion


        #region XML-Tags in element

        /// <summary>Erstellt XML-Tags für XmlElement und CellFormat</summary>
        /// <param name="e">Betroffener XmlElement</param>
        /// <param name="parentformat__">Betroffener CellFomrat</param>
        /// <returns></returns>
        protected IFlowElement FromXmlTag(XmlElement e, CellFormat parentformat__)
        {

            #region Quickformat of current Element
            // Every tag, even one that is unknown, is formatted with bold, italic, underline and
            // style before the switch, so all builders receive their own copy.
            CellFormat cf = QuickFormat(e, parentformat__);
            #endregion

            #region Default  - Element-Tag - Switch

            switch (e.Name.ToLower())
            {

                #region Text Elements

                #region span / element without a name
                case "span":
                case "b":
                case "i":
                case "u":
                    {
                        #region Element has no further Childs

                        // When an element has text but no child nodes its content is used
                        // directly; otherwise the children are rendered as a line.
                        if (e.ChildNodes.Count == 0 && !String.IsNullOrEmpty(e.InnerText))
                        {
                            return new FlowTextElement(e.InnerText.Trim(new[] { '\r', '\n' }), cf, false);
                        }
                        #endregion
                        return CreateLine(e.ChildNodes.Cast<XmlNode>(), cf);

                    }

                #endregion


                #region symbol

                case "symbol":

                    // Unknown symbol names are shown unchanged, so a misspelled name appears as
                    // plain text instead of failing.
                    return new FlowTextElement(SymbolText(e.InnerText.Trim()), cf, false);

                #endregion

                #region Offset

                case "offset":
                    {
                        #region Mixed Elements

                        BaseOffsetElement boe = new BaseOffsetElement();
                        ((FlowElement)boe).Format = cf;
                        boe.Scaler = Scaler;

                        string spezialtext = string.Empty;


                        // Text shorthand is used only for a single text child or no children; any
                        // child element switches to the sub, super and base tags below.
                        if (e.ChildNodes.Count == 1)
                        {
                            if (e.ChildNodes[0].NodeType == XmlNodeType.Text)
                                spezialtext = e.ChildNodes[0].InnerText;
                        }

                        else if (e.ChildNodes.Count == 0)
                            spezialtext = e.InnerText;

                        if (!String.IsNullOrEmpty(spezialtext))
                        {

                            string[] chunks;

                            #region seperator = '^'
                            // A caret wins over an underscore: "x^2" gives a superscript, "x_i"
                            // gives a subscript. Text with more than one separator, such as
                            // "a^b^c", leaves Main null and the element is dropped.
                            chunks = spezialtext.Split('^');

                            if (chunks.Length == 2)
                            {
                                //Main Element
                                boe.Main = new FlowTextElement(chunks[0])
                                {
                                    Format = new CellFormat(cf)
                                };

                                //Superscript
                                boe.Upper = new FlowTextElement(chunks[1])
                                {
                                    Format = new CellFormat(cf)
                                };
                             
                            }

                            #endregion
                            
                            #region seperator = '_'

                            else
                            {
                                chunks = spezialtext.Split('_');
                                if (chunks.Length == 2)
                                {
                                    //Main Element
                                    boe.Main = new FlowTextElement(chunks[0])
                                    {
                                        Format = new CellFormat(cf)
                                    };

                                    //Subscript
                                    boe.Lower = new FlowTextElement(chunks[1])
                                    {
                                        Format = new CellFormat(cf)
                                    };
                                  
                                }
                            }
                            #endregion

                        }
                        #endregion

                        #region XML - Items

                        else
                        {
                            // A missing sub, super or base child makes the indexer return null,
                            // and CreateLine(XmlElement, ...) then returns null for that part.
                            boe.Lower = CreateLine(e["sub"], cf);
                            boe.Upper = CreateLine(e["super"], cf);
                            boe.Main = CreateLine(e["base"], cf);
                        }
                        #endregion

                        #region Exceptions

                        // Without a base the whole offset element is dropped; with only a base the
                        // plain base is returned, so no offset element is built.
                        if (boe.Main == null)
                            return null;

                        if (boe.Lower == null && boe.Upper == null)
                            return boe.Main;

                        // The prefix mode is only read once the element is certain to be returned,
                        // after the shortcuts above.
                        boe.Mode = ParseEnum(e.GetAttribute("prefixmode"), PrefixMode.SuperscriptInLine);
                        #endregion

                        return boe;

                    }

                #endregion

                #endregion

                #region Ordering / Work - Sorting Tags

                #region FlowLine / FlowParagraph

                case "line":
                case "p":
                    {
                        // The children go into the first line of the new paragraph, so "line" and
                        // "p" produce the same result.
                        FlowParagraph paragraph = new FlowParagraph();
                        paragraph[0].AddRange(CreateItems(e.ChildNodes.Cast<XmlNode>(), cf));
                        return paragraph;
                    }

                #endregion

                #region FlowStackElement

                case "stack":
                    {

                        FlowStackElement stackelement = new FlowStackElement();
                        stackelement.AddRange(CreateItems(e.ChildNodes.Cast<XmlNode>(), cf));
                        return stackelement;

                    }
                #endregion

                #region FlowDivElement

                case "div":
                    {
                        FlowDivElement flowdivelement = new FlowDivElement();
                        flowdivelement.AddRange(CreateItems(e.ChildNodes.Cast<XmlNode>(), cf));
                        return flowdivelement;
                    }

                #endregion

                #endregion

                #region MajusculeElements

                #region Prod / Sum

                case "prod":
                case "sum":
                    {
                        // The symbol is given as a UTF-16 code: 8721 is U+2211 (∑) for sum and
                        // 8719 is U+220F (∏) for prod.
                        return new MajusculeElement(ParseEnum(e.GetAttribute("mode"), MajusculeMode.simple)
                                , (short)(e.Name.ToLower() == "sum" ? 8721 : 8719))
                        {
                            IndexFrom = CreateLine(e["indexfrom"], cf),
                            IndexTo = CreateLine(e["indexto"], cf),
                            Vector = CreateLine(e["vector"], cf)
                        };
                    }
                #endregion

                #endregion

                #region BoxElement

                case "box":
                    {
                        // The border, stripe and line style attributes are merged into one flags
                        // value; only border has a non-empty default (All).
                        return new BoxElement(CreateLine(e, cf), ParseEnum(e.GetAttribute("border"), BoxSide.all) | ParseEnum(e.GetAttribute("stripe"), BoxSide.none) | ParseEnum(e.GetAttribute("linestyle"), BoxSide.none));
                    }
                #endregion

                #region RootElement

                case "root":
                    {
                        return new RootElement(CreateLine(e, cf));
                    }
                #endregion

                #region TildeElement

                case "tilde":
                    {
                        return new TildeElement(CreateLine(e, cf));
                    }

                #endregion

                #region BracketElement

                case "bracket":
                    {
                        BracketMode bracketmode = ParseEnum(e.GetAttribute("mode"), BracketMode.round);
                        BracketSide side = ParseEnum(e.GetAttribute("side"), BracketSide.left | BracketSide.right);
                        return new BracketElement(bracketmode, side, CreateLine(e, cf));
                    }

                #endregion

                #region MatrixElement

                case "matrix":
                    {
                        var rows = new List<IFlowElement[]>();

                        // Only direct "row" children are read, and each child node of a row
                        // becomes one cell; rows may differ in cell count because none are padded.
                        foreach (XmlNode cellnode in e.SelectNodes("row"))
                        {
                            rows.Add(CreateItems(cellnode.ChildNodes.Cast<XmlNode>(), cf).ToArray());
                        }

                        return new MatrixElement()
                        {
                            Sizemode = ParseEnum(e.GetAttribute("sizemode"), SizeMode.compact),
                            Alignment = ParseEnum(e.GetAttribute("alignment"), ContentAlignment.MiddleCenter),
                            Cells = rows.ToArray()
                        };
                    }

                #endregion

                #endregion

                #region Unknown

                default:
                    // Unknown tags return null, and CreateItems then skips them along with their
                    // whole subtree.
                    return null;

                #endregion

            }
        }
        #endregion

        #region Analysation
        ///<summary>Analysiert dirkete Analsyse der HTML-Umwelt</summary>
        /// <typeparam name="T"> typed value</typeparam>
        /// <param name="text">Zugehöriger Eingabetext</param>
        /// <param name="defaultValue">Vorbestimmter Default Wert</param>
        /// <returns></returns>
        protected T ParseEnum<T>(string text, T defaultValue) where T : IConvertible
        {
            // A missing or empty attribute gives the default. Otherwise each comma-separated name
            // is parsed with Enum.Parse, which is case-sensitive and throws on an unknown name,
            // and the values are OR-ed, so "Left,Right" gives Left|Right.
            if (string.IsNullOrEmpty(text))
                return defaultValue;

            int rc = 0;
            foreach (var chunk in text.Split(',') )
                rc |= (int)Enum.Parse(typeof(T), chunk);

            // The boxing round-trip works only for enums backed by int; another underlying type
            // throws InvalidCastException when unboxed.
            return (T)(object)rc;
        }


        ///<summary>Analsye HTML XmlEleement und CellFormat für HTML-Style</summary>
        /// <param name="xml">Betroffener XmlElement des Dokuments</param>
        /// <param name="cf">Betroffene CellFormat</param>
        protected void AnalyseHTMLStyle(XmlElement xml, CellFormat cf) {

            string style = xml.GetAttribute("style");
            if (style != "")
            {

                int n;
                foreach (var item in style.Split(';'))
                {
                    // Declarations without a colon, or with the colon at position 0, are ignored;
                    // the value starts after the first colon only, so "font-family: a:b" keeps
                    // "a:b".
                    n = item.IndexOf(':');
                    if (n > 0)
                    {
                        string name = item.Substring(0, n).Trim();
                        string value = item.Substring(n+1).Trim();

                        if (name != "" && value != "")
                        {
                            switch (name.ToLower())
                            {
                                case "font-family":
                                    cf.fontname = value;
                                    break;

                                case "font-size":
                                    float fontsize;
                                    // Invariant culture is used so "10.5" means ten and a half
                                    // whatever the machine's locale; a value that does not parse
                                    // leaves the size unchanged.
                                    if (float.TryParse(value, NumberStyles.Number, NumberFormatInfo.InvariantInfo, out fontsize))
                                        cf.fontsize = fontsize;
                                    break;

                                case "color":
                                    Color color = ConvertColor(value);
                                    // An unrecognised colour gives Color.Empty and the inherited
                                    // text colour is kept.
                                    if (!color.IsEmpty)
                                        cf.textcolor = color;
                                    break;

                                case "align":
                                    cf.align = ParseEnum(value, ContentAlignment.TopLeft);
                                    break;
                            }
                        }
                    }
                }

            }

        }

        ///<summary>Eingabe der .net interne ColorTable für Farbwerte</summary>
        /// <param name="source">Zugehöriger Quelleingabetext</param>
        /// <returns>Color-Element aus .net Farbtabelle</returns>
        protected Color ConvertColor(string source) {

            Color color = Color.FromName(source);
            // Color.FromName returns a colour with ARGB 0 for unknown names, and that value
            // triggers the hex fallback. Named Transparent also has alpha 0 but a non-zero ARGB,
            // so it is kept.
            if (color.ToArgb() == 0)
            {
                color = Color.Empty;
                int n;
                // Only the six-digit "#RRGGBB" form is accepted, with an opaque alpha added in
                // front: "#FF8000" parses as 0xFFFF8000. Short "#RGB" or eight-digit forms give
                // Color.Empty.
                if (source.StartsWith("#") && source.Length == 7)
                {
                    if (int.TryParse("FF" + source.Substring(1), NumberStyles.HexNumber, NumberFormatInfo.InvariantInfo, out n))
                        color = Color.FromArgb(n);
                }
            }
            return color;
        
        }
        #endregion
        #region Math Symbols

        private static Dictionary<string, string> m_dict = new Dictionary<string, string>();
        /// <summary>
        /// The table is filled once per process; Add throws on a duplicate key, so a repeated name
        /// would break the type initializer and with it every use of the parser.
        /// </summary>
        static XmlDocFlowParser()
        {
            m_dict.Add("florin", "ƒ");//latin small letter f with hook = function = florin, U+0192 ISOtech
            m_dict.Add("function", "ƒ");//Symbol-Font

            m_dict.Add("Alpha", "Α");//greek capital letter alpha, U+0391

            m_dict.Add("Beta", "Β");//greek capital letter beta, U+0392
            m_dict.Add("Gamma", "Γ");//greek capital letter gamma,U+0393 ISOgrk3
            m_dict.Add("Delta", "Δ");//greek capital letter delta,U+0394 ISOgrk3
            m_dict.Add("Epsilon", "Ε");//greek capital letter epsilon, U+0395
            m_dict.Add("Zeta", "Ζ");//greek capital letter zeta, U+0396

            m_dict.Add("Eta", "Η");//greek capital letter eta, U+0397
            m_dict.Add("Theta", "Θ");//greek capital letter theta,U+0398 ISOgrk3
            m_dict.Add("Iota", "Ι");//greek capital letter iota, U+0399
            m_dict.Add("Kappa", "Κ");//greek capital letter kappa, U+039A
            m_dict.Add("Lambda", "Λ");//greek capital letter lambda,U+039B ISOgrk3

            m_dict.Add("Mu", "Μ");//greek capital letter mu, U+039C
            m_dict.Add("Nu", "Ν");//greek capital letter nu, U+039D
            m_dict.Add("Xi", "Ξ");//greek capital letter xi, U+039E ISOgrk3
            m_dict.Add("Omicron", "Ο");//greek capital letter omicron, U+039F
            m_dict.Add("Pi", "Π");//greek capital letter pi, U+03A0 ISOgrk3

            m_dict.Add("Rho", "Ρ");//greek capital letter rho, U+03A1
            m_dict.Add("Sigma", "Σ");//greek capital letter sigma,U+03A3 ISOgrk3

            m_dict.Add("Tau", "Τ");//greek capital letter tau, U+03A4

            m_dict.Add("Upsilon", "Υ");//greek capital letterupsilon,U+03A5 ISOgrk3

            m_dict.Add("Phi", "Φ");//greek capital letter phi,U+03A6 ISOgrk3
            m_dict.Add("Chi", "Χ");//greek capital letter chi, U+03A7
            m_dict.Add("Psi", "Ψ");//greek capital letter psi,U+03A8 ISOgrk3
            m_dict.Add("Omega", "Ω");//greek capital letter omega,U+03A9 ISOgrk3

            m_dict.Add("alpha", "α");//greek small letter alpha,U+03B1 ISOgrk3
            m_dict.Add("beta", "β");//greek small letter beta, U+03B2 ISOgrk3
            m_dict.Add("gamma", "γ");//greek small letter gamma,U+03B3 ISOgrk3
            m_dict.Add("delta", "δ");//greek small letter delta,U+03B4 ISOgrk3
            m_dict.Add("epsilon", "ε");//greek small letter epsilon,U+03B5 ISOgrk3
            m_dict.Add("zeta", "ζ");//greek small letter zeta, U+03B6 ISOgrk3
            m_dict.Add("eta", "η");//greek small letter eta, U+03B7 ISOgrk3
            m_dict.Add("theta", "θ");//greek small letter theta,U+03B8 ISOgrk3
            m_dict.Add("iota", "ι");//greek small letter iota, U+03B9 ISOgrk3
            m_dict.Add("kappa", "κ");//greek small letter kappa,U+03BA ISOgrk3
            m_dict.Add("lambda", "λ");//greek small letter lambda,U+03BB ISOgrk3
            m_dict.Add("mu", "μ");//greek small letter mu, U+03BC ISOgrk3
            m_dict.Add("nu", "ν");//greek small letter nu, U+03BD ISOgrk3
            m_dict.Add("xi", "ξ");//greek small letter xi, U+03BE ISOgrk3
            m_dict.Add("omicron", "ο");//greek small letter omicron, U+03BF NEW
            m_dict.Add("pi", "π");//greek small letter pi, U+03C0 ISOgrk3
            m_dict.Add("rho", "ρ");//greek small letter rho,U+03C1 ISOgrk3

            m_dict.Add("sigmaf", "ς");//greek small letter final sigma,U+03C2 ISOgrk3
            m_dict.Add("sigma", "σ");//greek small letter sigma,U+03C3 ISOgrk3
            m_dict.Add("tau", "τ");//greek small letter tau, U+03C4 ISOgrk3
            m_dict.Add("upsilon", "υ");//greek small letter upsilon,U+03C5 ISOgrk3
            m_dict.Add("phi", "φ");//greek small letter phi, U+03C6 ISOgrk3
            m_dict.Add("chi", "χ");//greek small letter chi, U+03C7 ISOgrk3
            m_dict.Add("psi", "ψ");//greek small letter psi, U+03C8 ISOgrk3
            m_dict.Add("omega", "ω");//greek small letter omega,U+03C9 ISOgrk3
            m_dict.Add("thetasym", "ϑ");//greek small letter theta symbol,U+03D1 NEW
            m_dict.Add("upsih", "ϒ");//greek upsilon with hook symbol,U+03D2 NEW
            m_dict.Add("piv", "ϖ");//greek pi symbol, U+03D6 ISOgrk3
            m_dict.Add("bull", "•");//bullet = black small circle,U+2022 ISOpub
            m_dict.Add("hellhip", "…");//horizontal ellipsis = three dot leader,U+2026 ISOpub
            m_dict.Add("hellip", "…");//horizontal ellipsis = three dot leader,U+2026 ISOpub
            m_dict.Add("prime", "′");//prime = minutes = feet, U+2032 ISOtech
            m_dict.Add("Prime", "″");//double prime = seconds = inches,U+2033 ISOtech
            m_dict.Add("oline", "‾");//overline = spacing overscore,U+203E NEW
            m_dict.Add("frasl", "⁄");//fraction slash, U+2044 NEW
            m_dict.Add("weierp", "℘");//script capital P = power set = Weierstrass p, U+2118 ISOamso
            m_dict.Add("image", "ℑ");//blackletter capital I = imaginary part, U+2111 ISOamso
            m_dict.Add("real", "ℜ");//blackletter capital R = real part symbol, U+211C ISOamso
            m_dict.Add("trade", "™");//trade mark sign, U+2122 ISOnum
            m_dict.Add("alefsym", "ℵ");// alef symbol = first transfinite cardinal, U+2135 NEW

            m_dict.Add("larr", "←");//leftwards arrow, U+2190 ISOnum
            m_dict.Add("uarr", "↑");//upwards arrow, U+2191 ISOnum
            m_dict.Add("rarr", "→");//rightwards arrow, U+2192 ISOnum
            m_dict.Add("darr", "↓");//downwards arrow, U+2193 ISOnum
            m_dict.Add("harr", "↔");//left right arrow, U+2194 ISOamsa
            m_dict.Add("crarr", "↵");//downwards arrow with corner leftwards= carriage return, U+21B5 NEW
            m_dict.Add("lArr", "⇐");//leftwards double arrow, U+21D0 ISOtech
            m_dict.Add("uArr", "⇑");//upwards double arrow, U+21D1 ISOamsa
            m_dict.Add("rArr", "⇒");//rightwards double arrow,U+21D2 ISOtech
            m_dict.Add("dArr", "⇓");//downwards double arrow, U+21D3 ISOamsa
            m_dict.Add("hArr", "⇔");//left right double arrow, U+21D4 ISOamsa

            m_dict.Add("forall", "∀");//for all, U+2200 ISOtech
            m_dict.Add("part", "∂");//partial differential, U+2202 ISOtech
            m_dict.Add("exist", "∃");//there exists, U+2203 ISOtech
            m_dict.Add("empty", "∅");//empty set = null set, U+2205 ISOamso
            m_dict.Add("nabla", "∇");//nabla = backward difference,U+2207 ISOtech

            m_dict.Add("isin", "∈");//element of, U+2208 ISOtech
            m_dict.Add("notin", "∉");//not an element of, U+2209 ISOtech
            m_dict.Add("ni", "∋");//contains as member, U+220B ISOtech

            m_dict.Add("prod", "∏");//n-ary product = product sign,U+220F ISOamsb

            m_dict.Add("sum", "∑");//n-ary sumation, U+2211 ISOamsb

            m_dict.Add("minus", "−");//minus sign, U+2212 ISOtech
            m_dict.Add("lowast", "∗");//asterisk operator, U+2217 ISOtech
            m_dict.Add("radic", "√");//square root = radical sign,U+221A ISOtech
            m_dict.Add("prop", "∝");//proportional to, U+221D ISOtech
            m_dict.Add("infin", "∞");//infinity, U+221E ISOtech
            m_dict.Add("ang", "∠");//angle, U+2220 ISOamso
            m_dict.Add("and", "∧");//logical and = wedge, U+2227 ISOtech
            m_dict.Add("or", "∨");//logical or = vee, U+2228 ISOtech
            m_dict.Add("cap", "∩");//intersection = cap, U+2229 ISOtech
            m_dict.Add("cup", "∪");//union = cup, U+222A ISOtech
            m_dict.Add("int", "∫");//integral, U+222B ISOtech
            m_dict.Add("there4", "∴");//therefore, U+2234 ISOtech
            m_dict.Add("sim", "∼");//tilde operator = varies with = similar to,U+223C ISOtech

            m_dict.Add("cong", "≅");//approximately equal to, U+2245 ISOtech
            m_dict.Add("asymp", "≈");//almost equal to = asymptotic to,U+2248 ISOamsr
            m_dict.Add("ne", "≠");//not equal to, U+2260 ISOtech
            m_dict.Add("equiv", "≡");//identical to, U+2261 ISOtech
            m_dict.Add("le", "≤");//less-than or equal to, U+2264 ISOtech
            m_dict.Add("ge", "≥");//greater-than or equal to,U+2265 ISOtech
            m_dict.Add("sub", "⊂");//subset of, U+2282 ISOtech
            m_dict.Add("sup", "⊃");//superset of, U+2283 ISOtech

            m_dict.Add("nsub", "⊄");//not a subset of, U+2284 ISOamsn
            m_dict.Add("sube", "⊆");//subset of or equal to, U+2286 ISOtech
            m_dict.Add("supe", "⊇");//superset of or equal to,U+2287 ISOtech

            m_dict.Add("oplus", "⊕");//circled plus = direct sum,U+2295 ISOamsb
            m_dict.Add("otimes", "⊗");//circled times = vector product,U+2297 ISOamsb
            m_dict.Add("perp", "⊥");//up tack = orthogonal to = perpendicular,U+22A5 ISOtech
            m_dict.Add("sdot", "⋅");//dot operator, U+22C5 ISOamsb
        }

        /// <summary>Ruft den umgewandelten Text aus Schlüssel - List auf</summary>
        /// <param name="text">Inhalt des Eingabetextes</param>
        /// <returns></returns>
        public static string SymbolText(string text)
        {
            string symbolText;
            // Lookup is case-sensitive: "Sigma" gives the capital letter and "sigma" the small
            // one.
            if (m_dict.TryGetValue(text, out symbolText))
                return symbolText;
            return text;
        }
        #endregion

    }
}
