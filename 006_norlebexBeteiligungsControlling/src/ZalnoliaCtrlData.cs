/*
 * Root XML document of the holdings controlling: it stores the holdings, the extra column
 * definitions with their id counter, and three chart axis selections. Holdings and extras are
 * serialized as arrays, while list and extraslist give the editable views. Items, GraphicItems and
 * the format indexer use the same column positions as the Beteiligung indexer; graphic positions
 * are shifted by one to leave out the name.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace norlebex.BeteiligungsControlling
{
    [XmlRoot("ZalnoliaCtrl", Namespace = "", IsNullable = false)]
    public class ZalnoliaCtrlData
    {
        /// <summary>
        /// The number of built-in columns including Name; extra column k sits at position
        /// fixedcolumns + k.
        /// </summary>
        public const int fixedcolumns  = 16;
        [XmlElement("beteiligung")]
        public Beteiligung[] beteiligungen { get; set; }
        public int x1 { get; set; }
        public int y1 { get; set; }
        public int x2 { get; set; }
        public int y2 { get; set; }
        public int x3 { get; set; }
        public int y3 { get; set; }
        public ColumnListe extraslist { get; set; }

        [XmlElement("extras")]
        public ExtraColumn[] extras
        {
            // Relies on the constructor having created extraslist before XmlSerializer assigns
            // this property.
            get { return extraslist.ToArray(); }
            set
            {
                extraslist.Clear();
                if (value != null)
                    extraslist.AddRange(value);
            }
        }
        private static readonly string[] defaultitems = new string[] 
            { "Umsatz Ist", "Umsatz Plan", "EBITDA", "EBIT", "Gewinn Ist", "Gewinn Plan", "EBIT-Marge", 
              "spezifischer Deckungsbeitrag", "Eigenkapitalbedarf", "Capital Employed", "ROCE", 
              "Std.Abw. Umsatz", "Std.Abw. EBIT", "VaR Gewinn", "EKR risikoadjustiert" };
        [XmlIgnore()] 
        public string[] GraphicItems
        {
            get
            {
                return defaultitems.Concat(extraslist.Select(x => x.name)).ToArray();
            }
        }
        public Evdavik.Formatting.INumberFormat<double> graphicitemformat(int index) { return this[index + 1]; }
        /// <summary>
        /// The name gets N, amounts N2 and ratios one-digit percent; an extra column is percent for
        /// any non-zero format code and N2 for zero. With two extras, 17 reads extraslist[1] and 18
        /// falls through to N.
        /// </summary>
        public Evdavik.Formatting.INumberFormat<double> this[int index] // indexer declaration
        {
            get
            {
                switch (index)
                {
                    case 0: return teldarel.common.currency.N;
                    case 1:
                    case 2:
                    case 3:
                    case 4:
                    case 5:
                    case 6:
                    case 9:
                    case 10:
                    case 12:
                    case 13:
                    case 14:
                        return teldarel.common.currency.N2;
                    case 7:
                    case 8:
                    case 11:
                    case 15:
                        return teldarel.common.currency.percentonedigit;
                    default:
                        {
                            if (index < fixedcolumns) return teldarel.common.currency.N2;
                            else if (extraslist.Count > index - fixedcolumns)
                            {
                                if (extraslist[index - fixedcolumns].format != 0) return teldarel.common.currency.percentonedigit; else return teldarel.common.currency.N2;
                            }

                        }
                        break;
                }
                return teldarel.common.currency.N;
            }
        }
        [XmlIgnore()]
        public string[] Items { get { return (new string[] { "Beteiligung" }).Concat(GraphicItems).ToArray(); } }
        [XmlIgnore()]
        public Beteiligungsliste list
        {
            // A new list is built on each read, so edits to it reach the document only when
            // assigned back through the setter.
            get
            {
                var temp = new Beteiligungsliste();
                if (beteiligungen != null) temp.AddRange(beteiligungen);
                return temp;
            }
            set
            {
                beteiligungen = value.ToArray();
            }
        }

        /// <summary>
        /// Default axis selections that FormGraphik copies into its boxes unless saved values
        /// replace them.
        /// </summary>
        public ZalnoliaCtrlData():base()
        {
            x1 = 0;
            y1 = 2;
	        x2 = 1;
	        y2 = 3;
	        x3 = 5;
	        y3 = 6;
            extraslist = new ColumnListe();
        }
        /// <summary>
        /// Being public read/write, the id counter is written to XML and restored with the
        /// document.
        /// </summary>
        public int NextExtraID { get { return extraslist.m_nextid; } set { extraslist.m_nextid = value; } }
    }
}
