/*
 * Turns an HTML-like markup string into a FlowLayoutDocument tree used to render formulas. Parse
 * wraps the input in an html root if needed, loads it as XML and walks the root's children through
 * CreateItems. CreateItems hands each element to FromXmlTag, which maps each known tag to a flow
 * element and recurses back into CreateItems or CreateLine for the tag's children. Formatting
 * flows downward: QuickFormat copies the parent CellFormat for each element and applies b/i/u and
 * the style attribute, so the parent format is never changed. The fields m_html and fdoc are
 * overwritten on every Parse call, so calls on one instance share them.
 */
namespace Evdavik.TimeSeries
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using Evdavik.FlowLayoutDoc;
    using System.Xml;
    using System.Linq;

    /// <summary>
    /// hilfsklasse zum parsen eines flow dokumentes mit Hilfe von html
    /// </summary>
    public class XmlDocFlowParser : IFlowParser
    {
        /// <summary>
        /// The source html code
        /// </summary>
        protected string m_html;

        /// <summary>
        /// The document currently being parsed
        /// </summary>
        protected FlowLayoutDocument fdoc;


        /// <summary>
        /// destiny font scaler
        /// </summary>
        IFontScaler m_scaler;

        /// <summary>
        /// Gets or sets a object implementing IFontScaler to support 
        /// handling small case letters in this flow element.
        /// </summary>
        protected IFontScaler Scaler
        {
            // Created lazily on first read, so every offset element built by one parser shares the
            // same scaler unless the setter replaced it.
            get
            {
                if (m_scaler == null)
                {
                    m_scaler = new FontScaler();
                }

                return m_scaler;
            }
            // Setting null makes the next read create a fresh FontScaler again.
            set
            {
                m_scaler = value;
            }
        }

        /// <summary>
        /// Parst das HTML
        /// </summary>
        public FlowLayoutDocument Parse(string html)
        {
            // Stored before wrapping, so HtmlSource returns the input as given, without the added
            // html root.
            m_html = html;

            // sicherstellen, dass das html ein Wurzelement hat
            if (!html.StartsWith("<html"))
                html = string.Format("<html>{0}</html>", html);

            // LoadXml needs well-formed XML with one root: "a<b>c</b>" becomes
            // "<html>a<b>c</b></html>" above, while unbalanced tags or HTML entities such as
            // &alpha; make it throw an XmlException.
            var doc = new XmlDocument();
            doc.LoadXml(html);
            var root = doc.DocumentElement;
            // Base format for the whole document, 10-point text with top and bottom margins of 2;
            // every nested element derives its format from a copy of this.
            var cf = new CellFormat();
            cf.TopMargin = 2;
            cf.BottomMargin = 2;
            cf.fontsize = 10;

            // A fresh document is created on every call, and a paragraph must be open before loose
            // elements can be added.
            fdoc = new FlowLayoutDocument();
            fdoc.BeginParagraph();
            // Only the root's children are processed, so the html root itself never reaches
            // FromXmlTag and its attributes are ignored.
            foreach (var item in CreateItems(root.ChildNodes.Cast<XmlNode>(), cf))
            {
                // A paragraph item closes the open paragraph, becomes a paragraph of its own, and
                // then a new empty paragraph is opened, so text before and after a <p> never joins
                // it.
                if (item is FlowParagraph)
                {
                    fdoc.EndParagraph();
                    fdoc.BeginParagraph(item as FlowParagraph);
                    fdoc.EndParagraph();
                    fdoc.BeginParagraph();
                }
                else if (item.GetType() == typeof(FlowLine))
                {
                    // Exact type check: only a plain FlowLine is added through fdoc.Current;
                    // subclasses of FlowLine fall through to AddElement.
                    fdoc.Current.Add(item as FlowLine);
                }
                else
                {
                    fdoc.AddElement(item);
                }
            }

            // Closes the last opened paragraph, which is empty if the input ended with a paragraph
            // item.
            fdoc.EndParagraph();

            return fdoc;
        }

        /// <summary>
        /// Gets the html code
        /// </summary>
        public string HtmlSource { get { return m_html; } }

        /// <summary>
        /// Creates a line element from a list of child nodes of a given element
        /// </summary>
        public IFlowElement CreateLine(XmlElement root, CellFormat cf)
        {
            // A missing optional child, such as e["sub"] on an offset tag without <sub>, arrives
            // here as null, and callers treat the null result as an absent part.
            if (root == null)
                return null;

            return CreateLine(root.ChildNodes.Cast<XmlNode>(), cf);
        }

        /// <summary>
        /// Creates a line element from a list of child nodes of a given element
        /// </summary>
        public IFlowElement CreateLine(IEnumerable<XmlNode> nodes, CellFormat cf)
        {
            // CreateItems returns a filled List, so the Count() and First() calls below do not
            // parse the nodes again.
            var items = CreateItems(nodes, cf);
            if (items == null)
                return null;

            // The result depends on the count: no children give an empty text element with a copy
            // of cf, one child is returned unwrapped, and two or more are wrapped in a FlowLine.
            if (items.Count() == 0)
            {
                return new FlowTextElement() { Format = new CellFormat(cf) };
            }
            else if (items.Count() == 1)
            {
                return items.First();
            }
            else
            {
                var line = new FlowLine();
                line.AddRange(items);
                // The line takes cf itself, not a copy, while its items keep their own formats.
                line.Format = cf;
                return line;
            }
        }

        /// <summary>
        /// Erzeugt eine bestimmte Format-Änderung für HTML wenn der Tag nur die Formatierung ändert
        /// </summary>
        /// <param name="cf">Das Cell-Format dem wir entnehmen.</param>
        protected CellFormat QuickFormat(XmlElement xml, CellFormat cf)
        {
            // Copying first means the b/i/u and style changes only reach this element and its
            // descendants; CreateItems relies on the result being a different instance from the
            // parent format.
            cf = new CellFormat(cf);

            switch (xml.Name.ToLower())
            {
                case "b": cf.Bold = true; break;
                case "i": cf.Italic = true; break;
                case "u": cf.Underline = true; break;
            }

            // Style runs after the tag flags, so a style attribute on <b> can still set font,
            // size, color or alignment.
            AnalyseHTMLStyle(xml, cf);

            return cf;
        }

        /// <summary>
        /// Erzeugt Elemente aus den Kindknoten als Spalten.
        /// </summary>
        protected IEnumerable<IFlowElement> CreateItems(IEnumerable<XmlNode> nodes, CellFormat parentformat)
        {
            // Builds a flat list of siblings; nodes that are neither text nor element, such as
            // comments, are skipped, and unknown tags vanish because FromXmlTag returns null for
            // them.
            List<IFlowElement> items = new List<IFlowElement>();

            foreach (var node in nodes)
            {
                if (node.NodeType == XmlNodeType.Text)
                {
                    // Text nodes keep the parent's formatting through their own copy of it.
                    items.Add(new FlowTextElement(node.InnerText, new CellFormat(parentformat), false));
                }
                else if (node.NodeType == XmlNodeType.Element)
                {
                    var el = (XmlElement)node;
                    var output = FromXmlTag(el, parentformat);
                    if (output != null)
                    {
                        // GetAttribute returns an empty string for a missing attribute, so ToolTip
                        // and Name are empty rather than null.
                        output.ToolTip = el.GetAttribute("ToolTip");
                        output.Name = el.GetAttribute("Name");

                        if (output.Format == null)
                        {
                            output.Format = new CellFormat(parentformat);
                        }
                        else if (output.Format == parentformat)
                        {
                            // A child holding the parent's exact CellFormat instance is rejected,
                            // because the Parent link set below would otherwise make that format
                            // its own parent.
                            throw new InvalidOperationException();
                        }

                        // Links the format to the parent format unless the element already set a
                        // parent, forming a chain back to the base format from Parse.
                        if (output.Format.Parent == null)
                        {
                            output.Format.Parent = parentformat;
                        }
                        items.Add(output);
                    }
                }
            }
            return items;
        }





        /// <summary>
        /// Die Tags die als fest implementierte Replacements verwendet werden können.
        /// 
        /// Die mathematische Syntax ist eher Grafisch als Textuell ausgelegt,
        /// Der Programmierer muss diese erst auf Text-Syntax (und Tags) mappen, damit die Formel grafisch dargestellt
        /// wird.
        /// 
        ///  (1) Offsets
        /// Tiefgestellt			:  a_b				:=> "a" tiefgestellt => "b" 
        /// Offsets sind auch möglich :  a_b^c =>              :=> a mit tiefgestelltem b und hochgestelltem c
        /// 
        /// Offset können auch mit Tags angegeben werden und sind ebenfalls schachtelbar (rekursiv)
        /// 
        ///	  Tag Syntax =											![verwendete Trennzeichen -> ^ oder _][^offset oder _offset]
        /// __					<offset><base>a<base><sub>b</sub></offset>					:=> "a" tiefgestellt => "b" 
        /// _^             <offset mode="lowerupper"><base>a<base><sub>b</sub><super>c</super></offset>   :=> a mit tiefgestelltem b und hochgestelltem c
        /// 
        ///  (2) Summen, PI, INT  
        ///  
        ///   \mbox{\SUM_{k = 1}^{n} k}						:=> n
        ///  &lt;sum[ mode="right"]&gt;
        ///    &lt;indexfrom>k = 1&lt;/indexfrom>
        ///    &lt;indexto>k = n&lt;/indexto>
        ///    &lt;vector>k&lt;/vector>
        ///  &lt;/sum>
        /// </summary>
        protected IFlowElement FromXmlTag(XmlElement e, CellFormat parentformat__)
        {
            // Every tag first gets its own format copy, so even structural tags such as matrix or
            // box take b/i/u and style from their attributes.
            var cf = QuickFormat(e, parentformat__);

            // Tag names are matched case-insensitively; any tag not listed reaches the final
            // return null and is dropped by CreateItems.
            switch (e.Name.ToLower())
            {
                case "span":
                case "b":
                case "i":
                case "u":
                    // <b>x</b> has one text child, so CreateLine returns that single text element
                    // with a bold copy of the format, while several children become a FlowLine.
                    if (e.ChildNodes.Count == 0 && !string.IsNullOrEmpty(e.InnerText))
                    {
                        return new FlowTextElement(e.InnerText, cf, false);
                    }


                    return CreateLine(e.ChildNodes.Cast<XmlNode>(), cf);

                case "symbol":
                    // The tag text is looked up as a symbol name, so <symbol>alpha</symbol> shows
                    // α; names not in the table are shown unchanged.
                    return new FlowTextElement(SymbolText(e.InnerText), cf, false);

                case "offset":
                    var output = new BaseOffsetElement() { Format = cf, Scaler = this.Scaler };

                    // Inhalt von offset holen (<base>base</base){1,2}
                    var text = string.Empty;
                    // The short text syntax is used only when the tag holds plain text, as its
                    // single child or as InnerText; any child element switches to the tag syntax
                    // below.
                    if (e.ChildNodes.Count == 1)
                    {
                        if (e.ChildNodes[0].NodeType == XmlNodeType.Text)
                            text = e.ChildNodes[0].InnerText;
                    }
                    else if (e.ChildNodes.Count == 0)
                    {
                        text = e.InnerText;
                    }

                    if (!String.IsNullOrEmpty(text))
                    {
                        // Text with exactly one '^' becomes base and upper part, so "x^2" gives
                        // Main "x" and Upper "2"; '_' is not split further here, so "a_b^c" gives
                        // Main "a_b" and Upper "c".
                        var split = text.Split(new char[] { '^' });

                        if (split.Length == 2)  // Upper
                        {
                            output.Main = new FlowTextElement(split[0]) { Format = new CellFormat(cf) };
                            output.Upper = new FlowTextElement(split[1]) { Format = new CellFormat(cf) };
                        }
                        else
                        {
                            // Without exactly one '^', exactly one '_' gives base and lower part,
                            // so "a_i" gives Main "a" and Lower "i"; any other count leaves Main
                            // null and the tag is dropped.
                            split = text.Split('_');
                            switch (split.Length)
                            {
                                case 2: // Lower
                                    output.Main = new FlowTextElement(split[0]) { Format = new CellFormat(cf) };
                                    output.Lower = new FlowTextElement(split[1]) { Format = new CellFormat(cf) };
                                    break;
                            }
                        }
                    }
                    else
                    {
                        // Tag syntax: the first <sub>, <super> and <base> child elements each
                        // become a line, and a missing child leaves its part null.
                        output.Lower = CreateLine(e["sub"], cf);
                        output.Upper = CreateLine(e["super"], cf);
                        output.Main = CreateLine(e["base"], cf);
                    }

                    // Without a base part there is nothing to attach offsets to, so the whole tag
                    // yields null and CreateItems skips it.
                    if (output.Main == null)
                        return null;

                    if (output.Lower == null && output.Upper == null)   // Offsets ohne etwas um es Hoch oder Runter zu legen ist überhaupt kein Offset => raus um keine Fehler beim Anwender zuzulassen.
                        return output.Main;

                    // The prefixmode attribute selects the PrefixMode, Default when it is absent.
                    output.Mode = ParseEnum<PrefixMode>(e.GetAttribute("prefixmode"), PrefixMode.Default);
                    return output;

                case "line":
                case "p":
                    FlowParagraph p = new FlowParagraph();            // Der Formatter hängt alles an ein Paragraphen-Element an auch wenn kein bedarf besteht
                    // Children go into the paragraph's first entry; Parse then places the
                    // paragraph as a paragraph of its own in the document.
                    p[0].AddRange(CreateItems(e.ChildNodes.Cast<XmlNode>(), cf));                  // Inhalt des <p>-Tag besorgen
                    return p;

                case "stack":
                    // stack and div differ only in the element type that holds the recursively
                    // built children.
                    var stack = new FlowStackElement();
                    stack.AddRange(CreateItems(e.ChildNodes.Cast<XmlNode>(), cf));
                    return stack;

                case "div":
                    var div = new FlowDivElement();
                    div.AddRange(CreateItems(e.ChildNodes.Cast<XmlNode>(), cf));
                    return div;

                case "prod":
                case "sum":
                    // The mode attribute picks the MajusculeMode, simple by default, and the tag
                    // name picks the operator character: ∑ for sum, ∏ for prod.
                    return new MajusculeElement(ParseEnum<MajusculeMode>(e.GetAttribute("mode"), MajusculeMode.simple), (short)(e.Name.ToLower() == "sum" ? '∑' : '∏'))
                    {
                        // Each part comes from the first child element of that name, and a missing
                        // indexfrom, indexto or vector leaves that part null.
                        IndexFrom = CreateLine(e["indexfrom"], cf),
                        IndexTo = CreateLine(e["indexto"], cf),
                        Vector = CreateLine(e["vector"], cf),
                    };

                case "box":
                    // The whole tag content becomes one line; border, stripe and linestyle are
                    // each parsed as BoxSide names and OR-ed into one value, with border
                    // defaulting to all.
                    return new BoxElement(
                         CreateLine(e, cf),
                        ParseEnum(e.GetAttribute("border"), BoxSide.all)
                        | ParseEnum(e.GetAttribute("stripe"), BoxSide.none)
                        | ParseEnum(e.GetAttribute("linestyle"), BoxSide.none)
                        );

                // root and bracket both wrap all of the tag's children as a single line.
                case "root":
                    return new RootElement(CreateLine(e, cf));

                case "bracket":
                    // Missing mode and side attributes default to round brackets on both sides.
                    var mode = ParseEnum(e.GetAttribute("mode"), BracketMode.round);
                    var side = ParseEnum(e.GetAttribute("side"), BracketSide.both);
                    return new BracketElement(mode, side, CreateLine(e, cf));

                case "matrix":
                    var mrows = new List<IFlowElement[]>();
                    // Only direct <row> children count as rows, and each row's children become its
                    // cells; rows may differ in length, so Cells can be jagged.
                    foreach (XmlNode rownode in e.SelectNodes("row"))
                    {
                        mrows.Add(CreateItems(rownode.ChildNodes.Cast<XmlNode>(), cf).ToArray());
                    }
                    // sizemode defaults to compact and alignment to MiddleCenter.
                    var mout = new MatrixElement()
                    {
                        Sizemode = ParseEnum(e.GetAttribute("sizemode"), SizeMode.compact),
                        Alignment = ParseEnum(e.GetAttribute("alignment"), ContentAlignment.MiddleCenter),
                        Cells = mrows.ToArray(),
                    };

                    return mout;
            }
            return null;
        }

        /// <summary>
        /// Für jede Option die so auf einer HTLM-Seite möglich wäre gibt es eine Methode als Muster aus wie Parameter, Argumente für 
        /// den Formatter in ein Flowdokument übertragen werden.
        /// 
        /// ChildNodes:
        ///							a, b, i, u, offset=(?base;?sub;?superscript), 
        /// </summary>
        protected T ParseEnum<T>(string text, T defaultValue) where T : IConvertible
        {
            // Missing or empty attributes give the default, so callers need not test whether an
            // attribute exists.
            if (string.IsNullOrEmpty(text))
                return defaultValue;

            int val = 0;
            // Each comma-separated name goes through Enum.Parse, which is case-sensitive and
            // throws on a name the enum lacks, and the results are OR-ed, so "MiddleCenter" yields
            // that member and "a,b" the combination of both.
            foreach (var str in text.Split(new char[] { ',' }))
            {
                val |= (int)Enum.Parse(typeof(T), str);
            }

            // Boxing the int and unboxing it as T gives the enum value with that number.
            return (T)(object)val;
        }

        /// <summary>
        /// Analysiert den "style" Parameter des gegebenen XML Tags und aktualisiert
        /// das Zellen Format neu.
        /// </summary>
        /// <param name="xml">Das XMLElement mit dem style Attribut.</param>
        /// <param name="cf">Das Zellen format das aktualisiert wird.</param>
        protected void AnalyseHTMLStyle(XmlElement xml, CellFormat cf)
        {
            // GetAttribute returns an empty string for a missing style attribute, which skips the
            // whole loop.
            var style = xml.GetAttribute("style");
            if (style != "")
            {
                // Declarations are split at ';' and each one at its first ':', so "font-size: 12;
                // color: red" sets size 12 and red text; an entry with nothing before ':' is
                // ignored.
                foreach (var syntax in style.Split(';'))
                {
                    int idx = syntax.IndexOf(':');
                    if (idx > 0)
                    {
                        string param = syntax.Substring(0, idx).Trim();
                        string arg = syntax.Substring(idx + 1).Trim();

                        if (param != "" && arg != "")
                        {
                            // Property names are compared case-insensitively, and unknown ones are
                            // ignored.
                            switch (param.ToLower())
                            {
                                case "font-family":
                                    cf.fontname = arg;
                                    break;

                                case "font-size":
                                    float f;
                                    // Parsed with the invariant culture, so "12.5" means 12.5 on
                                    // every system; a value with a unit such as "12pt" fails, the
                                    // size stays unchanged and the next declaration is read.
                                    if (!float.TryParse(arg, System.Globalization.NumberStyles.Number, System.Globalization.NumberFormatInfo.InvariantInfo, out f))
                                        continue;

                                    cf.fontsize = f;
                                    break;

                                case "color":
                                    // Colors that ConvertColor cannot read come back as
                                    // Color.Empty and leave the text color unchanged.
                                    var col = ConvertColor(arg);
                                    if (col.IsEmpty)
                                        continue;

                                    cf.textcolor = col;
                                    break;

                                case "align":
                                    // align takes ContentAlignment member names such as
                                    // "MiddleRight", or a comma list of them.
                                    cf.align = ParseEnum(arg, ContentAlignment.TopLeft);
                                    break;
                            }
                        }
                    }
                }
            }
        }



        /// <summary>
        /// Wandelt eine für HTML gängige Farbbeschreibung in eine GDI Farbe um.
        /// </summary>
        /// <param name="source">Die Farbbeschreibung.</param>
        protected Color ConvertColor(string source)
        {
            // Known names such as "red" resolve through Color.FromName; an unknown name gives a
            // color whose ARGB value is 0, which starts the hex fallback.
            var col = Color.FromName(source);
            if (col.ToArgb() == 0)
            {
                col = Color.Empty;
                int val;
                // Only the six-digit "#RRGGBB" form is read: "FF" is prefixed as alpha, so
                // "#336699" parses as 0xFF336699, a fully opaque color, while other forms leave
                // Color.Empty.
                if (source.StartsWith("#") && source.Length == 7 && int.TryParse("FF" + source.Substring(1), System.Globalization.NumberStyles.HexNumber, System.Globalization.NumberFormatInfo.InvariantInfo, out val))
                {
                    col = Color.FromArgb(val);
                }
            }
            return col;
        }



        /// <summary>
        /// Dictionary für wichtige HTML-Quellcode-Symbole
        /// </summary>
        static Dictionary<string, string> m_dict = new Dictionary<string, string>();

        /// <summary>
        /// Fills the symbol table once, before the type is first used; Dictionary.Add throws on a
        /// repeated key, so each name added here must be unique.
        /// </summary>
        static XmlDocFlowParser()
        {
            m_dict.Add("florin", "ƒ");
            m_dict.Add("function", "ƒ");

            // greek
            m_dict.Add("Alpha", "Α");
            // Upper- and lower-case names such as Beta and beta are separate keys, because the
            // dictionary compares them case-sensitively.
            m_dict.Add("Beta", "Β");
            m_dict.Add("Gamma", "Γ");
            m_dict.Add("Delta", "Δ");
            m_dict.Add("Epsilon", "Ε");
            m_dict.Add("Zeta", "Ζ");
            m_dict.Add("Eta", "Η");
            m_dict.Add("Theta", "Θ");
            m_dict.Add("Iota", "Ι");
            m_dict.Add("Kappa", "Κ");
            m_dict.Add("Lambda", "Λ");
            m_dict.Add("Mu", "Μ");
            m_dict.Add("Nu", "Ν");
            m_dict.Add("Xi", "Ξ");
            m_dict.Add("Omicron", "Ο");
            m_dict.Add("Pi", "Π");
            m_dict.Add("Rho", "Ρ");
            m_dict.Add("Sigma", "Σ");
            m_dict.Add("Tau", "Τ");
            m_dict.Add("Upsilon", "Υ");
            m_dict.Add("Phi", "Φ");
            m_dict.Add("Chi", "Χ");
            m_dict.Add("Psi", "Ψ");
            m_dict.Add("Omega", "Ω");
            m_dict.Add("alpha", "α");
            m_dict.Add("beta", "β");
            m_dict.Add("gamma", "γ");
            m_dict.Add("delta", "δ");
            m_dict.Add("epsilon", "ε");
            m_dict.Add("zeta", "ζ");
            m_dict.Add("eta", "η");
            m_dict.Add("theta", "θ");
            m_dict.Add("iota", "ι");
            m_dict.Add("kappa", "κ");
            m_dict.Add("lambda", "λ");
            m_dict.Add("mu", "μ");
            m_dict.Add("nu", "ν");
            m_dict.Add("xi", "ξ");
            m_dict.Add("omicron", "ο");
            m_dict.Add("pi", "π");
            m_dict.Add("rho", "ρ");
            m_dict.Add("sigmaf", "ς");
            m_dict.Add("sigma", "σ");
            m_dict.Add("tau", "τ");
            m_dict.Add("upsilon", "υ");
            m_dict.Add("phi", "φ");
            m_dict.Add("chi", "χ");
            m_dict.Add("psi", "ψ");
            m_dict.Add("omega", "ω");
            m_dict.Add("thetasym", "ϑ");
            m_dict.Add("upsih", "ϒ");
            m_dict.Add("piv", "ϖ");
            m_dict.Add("bull", "•");
            m_dict.Add("hellhip", "…");
            m_dict.Add("hellip", "…");
            m_dict.Add("prime", "′");
            m_dict.Add("Prime", "″");
            m_dict.Add("oline", "‾");
            m_dict.Add("frasl", "⁄");
            m_dict.Add("weierp", "℘");
            m_dict.Add("image", "ℑ");
            m_dict.Add("real", "ℜ");
            m_dict.Add("trade", "™");
            m_dict.Add("alefsym", "ℵ");
            m_dict.Add("larr", "←");
            m_dict.Add("uarr", "↑");
            m_dict.Add("rarr", "→");
            m_dict.Add("darr", "↓");
            m_dict.Add("harr", "↔");
            m_dict.Add("crarr", "↵");
            m_dict.Add("lArr", "⇐");
            m_dict.Add("uArr", "⇑");
            m_dict.Add("rArr", "⇒");
            m_dict.Add("dArr", "⇓");
            m_dict.Add("hArr", "⇔");
            m_dict.Add("forall", "∀");
            m_dict.Add("part", "∂");
            m_dict.Add("exist", "∃");
            m_dict.Add("empty", "∅");
            m_dict.Add("nabla", "∇");
            m_dict.Add("isin", "∈");
            m_dict.Add("notin", "∉");
            m_dict.Add("ni", "∋");
            m_dict.Add("prod", "∏");
            m_dict.Add("sum", "∑");
            m_dict.Add("minus", "−");
            m_dict.Add("lowast", "∗");
            m_dict.Add("radic", "√");
            m_dict.Add("prop", "∝");
            m_dict.Add("infin", "∞");
            m_dict.Add("ang", "∠");
            m_dict.Add("and", "∧");
            m_dict.Add("or", "∨");
            m_dict.Add("cap", "∩");
            m_dict.Add("cup", "∪");
            m_dict.Add("int", "∫");
            m_dict.Add("there4", "∴");
            m_dict.Add("sim", "∼");
            m_dict.Add("cong", "≅");
            m_dict.Add("asymp", "≈");
            m_dict.Add("ne", "≠");
            m_dict.Add("equiv", "≡");
            m_dict.Add("le", "≤");
            m_dict.Add("ge", "≥");
            m_dict.Add("sub", "⊂");
            m_dict.Add("sup", "⊃");
            m_dict.Add("nsub", "⊄");
            m_dict.Add("sube", "⊆");
            m_dict.Add("supe", "⊇");
            m_dict.Add("oplus", "⊕");
            m_dict.Add("otimes", "⊗");
            m_dict.Add("perp", "⊥");
            m_dict.Add("sdot", "⋅");
        }

        /// <summary>
        /// HTML-Rendering funktion bauen und der Textdarstellung davon entsprechend in der t.Destiny-Renderer Symbole verwenden.
        /// </summary>
        public static string SymbolText(string text)
        {
            string output;
            // The lookup is exact and case-sensitive, so "Omega" gives Ω and "omega" gives ω; any
            // other text, including an empty string, is returned unchanged.
            if (m_dict.TryGetValue(text, out output))
                return output;
            return text;
        }
    }
}
