/*
 * Builds formula markup as strings and keeps each formula's parsed layout document alongside its
 * markup. Sequences supplies string extensions that wrap text in line, offset, subscript,
 * superscript, matrix, box, symbol and span tags. Its process helpers also register the parameters
 * a formula mentions on an RFProcess and put their label markup into the returned text. RFFormula
 * parses assigned markup through TSSetup.Parser, restyles named elements on request and raises
 * StyleChanged. Merge stacks two formulas as separate lines while forwarding the style changes of
 * both sources.
 */
using Evdavik.FlowLayoutDoc;
using System;
using System.Linq;
using System.Text;

namespace Evdavik.TimeSeries
{
    public class RFFormula
    {
        #region data

        /// <summary>
        /// Parsed form of m_html, replaced whenever Html is set; until then it is an empty document
        /// while m_html stays null.
        /// </summary>
        private FlowLayoutDocument m_doc;
        private string m_html;

        #endregion data

        #region Events

        public event StyleChangedHandler StyleChanged;
        public delegate void StyleChangedHandler(RFFormula sender);

        #endregion Events

        #region constructor

        public RFFormula()
        {
            m_doc = new FlowLayoutDocument();
        }

        #endregion constructor

        #region Properties

        public string Html
        {
            get
            {
                return m_html;
            }
            set
            {
                m_html = value;
                // Parsing here keeps GetDocument and HighlightElement in step with the markup;
                // assigning m_html alone would leave the old document in place.
                m_doc = TSSetup.Parser.Parse(value);
            }
        }

        public static RFFormula Merge(RFFormula f1, RFFormula f2)
        {
            // If either side has no markup, the other formula object itself is returned, not a new
            // one, and no events are wired; when both are missing the result is f2, which may be
            // null.
            if (f1?.Html == null)
                return f2;
            if (f2?.Html == null)
                return f1;

            RFFormula f = new RFFormula();
            string h1 = f1.Html;
            if (h1 == null) throw new ArgumentNullException();
            // Each side becomes its own line unless it already starts with a line tag, e.g. "a"
            // and "<line>b</line>" merge to "<line>a</line><line>b</line>".
            if (!h1.StartsWith("<line"))
                h1 = string.Format("<line>{0}</line>", h1);
            string h2 = f2.Html;
            if (h2 == null) throw new ArgumentNullException();
            if (!h2.StartsWith("<line"))
                h2 = string.Format("<line>{0}</line>", h2);
            f.Html = h1 + h2;

            // The merged formula holds its own parsed document, so these handlers only forward the
            // signal: a style change on either source re-raises StyleChanged with the merged
            // formula as sender.
            f1.StyleChanged += f.OnStyleChanged;
            f2.StyleChanged += f.OnStyleChanged;
            return f;
        }

        protected void OnStyleChanged(RFFormula sender)
        {
            StyleChanged?.Invoke(this);
        }

        public FlowLayoutDocument GetDocument()
        {
            return m_doc;
        }

        public void HighlightElement(string name, HighlightMode mode)
        {
            // Only the first named element with a matching name is restyled; with no match nothing
            // changes and no event fires.
            var element = m_doc.NamedElements.Where(x => x.Name == name).FirstOrDefault();
            if (element != null)
            {
                switch (mode)
                {
                    case HighlightMode.None:
                        element.Format.textcolor = System.Drawing.Color.Black;
                        element.Format.Bold = false;
                        break;

                    case HighlightMode.Focus:
                        element.Format.textcolor = System.Drawing.Color.Red;
                        element.Format.Bold = true;
                        break;

                    case HighlightMode.Disabled:
                        element.Format.textcolor = System.Drawing.Color.LightGray;
                        break;

                    default:
                        break;
                }
                // Raised for every match, including a mode that falls to the default branch and
                // changes nothing; Disabled changes only the colour and keeps the bold setting.
                StyleChanged?.Invoke(this);
            }
        }

        public enum HighlightMode
        {
            None,
            Focus,
            Disabled
        }
        #endregion Properties
    }

    public static class Sequences
    {
        public static string ToLine(this string content)
        {
            return string.Format("<line>{0}</line>", content);
        }

        public static string Index(this string basis, string index)
        {
            return string.Format("<offset><base>{0}</base><sub>{1}</sub></offset>", basis, index);
        }

        public static string Exponent(this string basis, string index)
        {
            return string.Format("<offset><base>{0}</base><super>{1}</super></offset>", basis, index);
        }

        public static string IndexExponent(this string basis, string index, string exponent)
        {
            return string.Format("<offset><base>{0}</base><sub>{1}</sub><super>{2}</super></offset>", basis, index, exponent);
        }

        /// <summary>
        /// Rows come from dimension 0 and columns from dimension 1, so a 2×3 array yields one
        /// matrix tag holding two row tags of three spans each. Cell text is inserted verbatim, so
        /// cells can carry markup themselves.
        /// </summary>
        public static string Matrix(this string[,] matrix, string alignment)
        {
            StringBuilder b = new StringBuilder();
            b.Append(string.Format("<matrix alignment='{0}'>", alignment));
            for (int row = 0; row < matrix.GetLength(0); row++)
            {
                b.Append("<row>");
                for (int col = 0; col < matrix.GetLength(1); col++)
                {
                    b.AppendFormat("<span>{0}</span>", matrix[row, col]);
                }
                b.Append("</row>");
            }
            b.Append("</matrix>");
            return b.ToString();
        }

        public static string Bar(this string basis)
        {
            return string.Format("<box border=\"top\">{0}</box>", basis);
        }

        private static string DoubleBar(this string basis)
        {
            return string.Format("<box border=\"top\" stripe=\"doubleline\">{0}</box>", basis);
        }

        /// <summary>
        /// Like Plus, Minus and Mal, this appends the operator after the given text, so chains read
        /// left to right, e.g. "a".Plus() + "b" gives "a+b".
        /// </summary>
        public static string Equals(this string line)
        {
            return string.Format("{0}=", line);
        }

        public static string Plus(this string line)
        {
            return string.Format("{0}+", line);
        }

        public static string Minus(this string line)
        {
            return string.Format("{0}-", line);
        }

        public static string Mal(this string line)
        {
            return string.Format("{0}<symbol>sdot</symbol>", line);
        }

        public static string Symbol(this string symbol)
        {
            return string.Format("<symbol>{0}</symbol>", symbol);
        }

        /// <summary>
        /// A null or empty name gives a plain span; otherwise the span carries a Name attribute
        /// that HighlightElement can find.
        /// </summary>
        public static string Symbol(this string symbol, string name)
        {
            return symbol.Symbol().Span(name);
        }

        public static string Span(this string content, string name)
        {
            if (string.IsNullOrEmpty(name))
                return string.Format("<span>{0}</span>", content);
            else
                return string.Format("<span Name=\"{1}\">{0}</span>", content, name);
        }

        public static string Epsilont()
        {
            return "epsilon".Symbol().Index("t");
        }

        public static string DeltaYt()
        {
            return ("Delta".Symbol() + "Y").Index("t");
        }

        public static string VarTEq(string variable)
        {
            return variable.Index("t") + "=";
        }

        public static string XtEq()
        {
            return "X".Index("t") + "=";
        }

        public static string YtEq()
        {
            return "Y".Index("t") + "=";
        }

        public static string YEq()
        {
            return "Y".Index("t") + "=";
        }

        public static string wtEq()
        {
            return "w".Index("t") + "=";
        }

        public static string XWachstum()
        {
            return ("X".Index("t") + "=" + "X".Index("t-1") + "*(1+" + "w".Index("t") + ")").ToLine();
        }

        public static string EpsilonNormal(this RFProcess process)
        {
            return process.EpsilonNormal(false);
        }

        /// <summary>
        /// With OhneSigma false, a Double parameter "sigma" is registered and the sigma symbol in
        /// the formula gets a span named "sigma". With it true, nothing is registered and the
        /// symbol is an unnamed span.
        /// </summary>
        public static string EpsilonNormal(this RFProcess process, bool OhneSigma)
        {
            if (!OhneSigma)
            {
                process.Parameters.Add("sigma", "sigma".Symbol("Sigma"));
                process.Parameters["sigma"].paramtype = ParamType.Double;
            }
            return Epsilont() + "=N(0," + "sigma".Symbol(OhneSigma ? null : "sigma") + ")";
        }

        /// <summary>
        /// Registers sigma as a Cabinet parameter and reuses its label markup in the formula; the
        /// epsilon here carries no t subscript.
        /// </summary>
        public static string EpsilonMetaNormal(this RFProcess process)
        {
            RFParameter p = process.Parameters.Add("sigma", "sigma".Symbol());
            process.Parameters["sigma"].paramtype = ParamType.Cabinet;
            return "epsilon".Symbol() + "=N(0," + p.labelhtml + ")";
        }

        public static string EpsilonNormalPareto(this RFProcess process)
        {
            return process.EpsilonNormalPareto(false, false);
        }

        /// <summary>
        /// Sigma and Potenz are registered only when their flags are false, and the formula falls
        /// back to plain text for whichever was left out. Grenze is always registered and limited
        /// to 0 through 0.999999.
        /// </summary>
        public static string EpsilonNormalPareto(this RFProcess process, bool OhneSigma, bool OhnePotenz)
        {
            RFParameter pSigma = null, pPotenz = null;

            if (!OhneSigma)
            {
                pSigma = process.Parameters.AddNamed("sigma", "sigma".Symbol());
            }
            if (!OhnePotenz)
            {
                pPotenz = process.Parameters.AddNamed("potenz", "Potenz");
            }
            RFParameter pGrenze = process.Parameters.AddNamed("grenze", "grenze");
            process.Parameters["grenze"].MinValue = 0;
            process.Parameters["grenze"].MaxValue = 0.999999;

            return "<symbol>epsilon</symbol>=NPar(0," + (pSigma?.labelhtml ?? "sigma".Symbol()) + ", " + (pPotenz?.labelhtml ?? "Potenz") + ", " + pGrenze.labelhtml + ")";
        }

        /// <summary>
        /// All three parameters are registered and switched to Cabinet; the sigma shown is a fresh
        /// span named "sigma" rather than the registered label.
        /// </summary>
        public static string EpsilonMetaNormalPareto(this RFProcess process)
        {
            RFParameter pSigma = process.Parameters.AddNamed("sigma", "sigma".Symbol());
            RFParameter pPotenz = process.Parameters.AddNamed("potenz", "Potenz");
            RFParameter pGrenze = process.Parameters.AddNamed("grenze", "Grenze");
            process.Parameters["grenze"].MinValue = 0;
            process.Parameters["grenze"].MaxValue = 0.999999;

            process.Parameters["sigma"].paramtype = ParamType.Cabinet;
            process.Parameters["potenz"].paramtype = ParamType.Cabinet;
            process.Parameters["grenze"].paramtype = ParamType.Cabinet;

            return "epsilon".Symbol() + "=NPar(0," + "sigma".Symbol("sigma") + ", " + pPotenz.labelhtml + ", " + pGrenze.labelhtml + ")";
        }

        /// <summary>
        /// Registers s0, s1 and s2 with subscripted labels and returns sigma squared at t (t&gt;1)
        /// = s0 + s1 times epsilon squared at t-1 + s2 times sigma squared at t-1. Plus and Mal
        /// attach their operator to the label before them.
        /// </summary>
        public static string S123Garch(this RFProcess process)
        {
            string template = "<offset><base>s</base><sub>{0}</sub></offset>";
            RFParameter s0 = process.Parameters.AddNamed("s0", string.Format(template, 0));
            RFParameter s1 = process.Parameters.AddNamed("s1", string.Format(template, 1));
            RFParameter s2 = process.Parameters.AddNamed("s2", string.Format(template, 2));

            return "sigma".Symbol().IndexExponent("t;t>1", "2") + "=" + s0.labelhtml.Plus() + s1.labelhtml.Mal() + "epsilon".Symbol().IndexExponent("t-1", "2").Plus() + s2.labelhtml.Mal() + "sigma".Symbol().IndexExponent("t-1", "2");
        }

        /// <summary>
        /// Registers wybar, the yearly m and YBar series, YDoubleBar and ay. m is editable from
        /// period 0 on, while YBar starts at period -1 and is editable only in negative periods,
        /// matching RFParameter.Editable. The formula reads YBar at t = YBar at t-1 times (1 +
        /// wybar) + m at t + ay times (YBar at t − YDoubleBar) raised to T−t; the empty index
        /// leaves an empty subscript.
        /// </summary>
        public static string YBar(this RFProcess process)
        {
            RFParameter pWybar = process.Parameters.AddNamed("wybar", "w".Index("y".Bar()));
            process.Parameters.Add(new RFParameter() { name = "m", paramtype = ParamType.Double, periodicity = ParamPeriodicity.Yearly, labelhtml = "m".Index("t"), EditablePeriods = editable.positive });
            process.Parameters.Add(new RFParameter() { name = "YBar", paramtype = ParamType.Double, periodicity = ParamPeriodicity.Yearly, labelhtml = "Y".Bar().Index("t"), StartPeriod = -1, EditablePeriods = editable.negative });
            RFParameter pYDoubleBar = process.Parameters.AddNamed("YDoubleBar", "Y".DoubleBar());
            RFParameter pay = process.Parameters.AddNamed("ay", "a".Index("y"));
            return "Y".Bar().Index("t") + "=" + "Y".Bar().Index("t-1").Mal() + "(1+" + pWybar.labelhtml + ")+" + "m".Index("t") + "+" + pay.labelhtml.Mal() + ("(" + "Y".Bar().Index("t") + "-" + pYDoubleBar.labelhtml + ")").IndexExponent(string.Empty, "T-t");
        }
    }
}
