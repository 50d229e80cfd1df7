/*
 * Models one holding's figures and shows a list of holdings in an editable table with a totals
 * row. Beteiligung exposes sixteen fixed values by column position through its indexer, followed
 * by user-defined extra columns. The values of those extra columns live in ExtrasList and are
 * keyed by ExtraColumn.id, not by position. BeteiligungenRowsetFormatter copies objects into
 * matrix rows with SetLine and back with GetLine, and UpdateMargin refreshes the last row's
 * totals.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using RowSet;
using System.Xml.Serialization;
using Evdavik.Elements.Table;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Formatting;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Xml;
namespace norlebex.BeteiligungsControlling
{
    public class Beteiligung
    {
        public String Name { get; set; }
        public double UmsatzIst { get; set; }
        public double UmsatzPlan { get; set; }
        public double SDB { get; set; }
        public double EBITDA { get; set; }
        public double EBIT { get; set; }
        public double GewinnIst { get; set; }
        public double GewinnPlan { get; set; }
        public double VaREBIT { get; set; }
        public double EKBedarf { get; set; }
        public double CE { get; set; }
        public double StdAbwUmsatz { get; set; }
        public double StdAbwEBIT { get; set; }

        /// <summary>
        /// These ratios are computed on every read and, being get-only, are not written to XML; as
        /// double divisions, a zero UmsatzPlan, EKBedarf or CE yields Infinity or NaN instead of
        /// throwing.
        /// </summary>
        public double EbitMarge { get { return EBIT / UmsatzPlan; } }
        public double EKRRA { get { return GewinnPlan / EKBedarf; } }
        public double ROCE { get { return EBIT / CE; } }

        /// <summary>
        /// Looks up the entry whose id matches the extra column at position index; with no entry
        /// the result is 0, so a new column reads as zero until edited.
        /// </summary>
        public double ExtraItem_get(int index, ColumnListe extras)
        {
            extra ex = ExtrasList.FirstOrDefault((x) => x.id == extras[index].id);
            if (ex == null) { return 0; }
            else
            {
                return ex.value;
            }
        }
        /// <summary>
        /// Adds an (id, value) entry on the first write for that column and overwrites it
        /// afterwards.
        /// </summary>
        public void ExtraItem_set(int index, ColumnListe extras, double value)
        {
            extra ex = ExtrasList.FirstOrDefault((x) => x.id == extras[index].id);
            if (ex == null)
            {
                ExtrasList.Add(new extra(extras[index].id, value));
            }
            else
            {
                ex.value = value;
            }
        }
        [XmlIgnore()]
        public List<extra> ExtrasList { get; set; } = new List<extra>();

        /// <summary>
        /// Serialized as repeated extra elements; the getter returns an array copy, and the setter
        /// replaces the list contents, leaving it empty for null.
        /// </summary>
        [XmlElement("extra")]
        public extra[] Extras
        {
            get { return ExtrasList.ToArray(); }
            set
            {
                ExtrasList.Clear();
                if (value != null)
                    ExtrasList.AddRange(value);
            }
        }
        /// <summary>
        /// Shifts by one to skip Name, so graphic index 0 is UmsatzIst, matching
        /// ZalnoliaCtrlData.GraphicItems.
        /// </summary>
        public object GraphicItem(int index, ColumnListe extras) { return this[index + 1, extras]; }
        /// <summary>
        /// Maps a table column position to its value: 0 is Name, 1 to 15 are the fixed figures in
        /// table order, and 16 onward address extras by position.
        /// </summary>
        public object this[int index, ColumnListe extras] // indexer declaration
        {
            get
            {
                switch (index)
                {
                    case 0: return this.Name;
                    case 1: return UmsatzIst;
                    case 2: return UmsatzPlan;
                    case 3: return EBITDA;
                    case 4: return EBIT;
                    case 5: return GewinnIst;
                    case 6: return GewinnPlan;
                    case 7: return EbitMarge;
                    case 8: return SDB;
                    case 9: return EKBedarf;
                    case 10: return CE;
                    case 11: return ROCE;
                    case 12: return StdAbwUmsatz;
                    case 13: return StdAbwEBIT;
                    case 14: return VaREBIT;
                    case 15: return EKRRA;
                    default:
                        // With two extras, index 17 reads extra position 1, while index 18 lies
                        // past the end and returns NaN.
                        if (extras.Count <= index - ZalnoliaCtrlData.fixedcolumns) return Double.NaN; else return ExtraItem_get(index - ZalnoliaCtrlData.fixedcolumns, extras);

                }
            }
        }
    }
    /// <summary>
    /// m_extras defines the columns after the fixed ones, and m_sum lists the column positions
    /// totalled in the last row.
    /// </summary>
    public class BeteiligungenRowsetFormatter : RowsetFormatter<Beteiligung>
    {
        public delegate void ValueChangedEventHandler();
        public event ValueChangedEventHandler ValueChanged;
        protected ColumnListe m_extras;
        protected List<int> m_sum;
        public BeteiligungenRowsetFormatter(IRowset<Beteiligung> rs, HeadedTable ht, TableTools tb,ColumnListe extras) : base(rs, ht, tb)
        {
          // The one bottom margin row is the totals row that FormatRow styles and UpdateMargin
          // fills.
          m_bottommargin = 1;
          m_extras = extras;
          m_sum = new List<int>();
          // Every column starts with N2 format and, except column 0, right alignment; the
          // statements below override this per column.
          var cd = new ColumnDescription[ZalnoliaCtrlData.fixedcolumns + extras.Count];
          for (var i = 0;i<= 15 + extras.Count;++i)
          {
           cd[i] = new ColumnDescription();
           cd[i].RowType= typeof(Beteiligung);
           cd[i].format = teldarel.common.currency.N2;
           if (i>0)  cd[i].align = ContentAlignment.TopRight;
          }
          cd[0].heading = "Beteiligung";
          cd[0].MemberName = "Name";
          cd[0].format = null;
          cd[1].heading = "Umsatz\r\nIst";
          cd[1].MemberName = "UmsatzIst";
          cd[1].width = 120;
          // Each m_sum.Add registers the column just described; columns 7, 11, 12, 13 and 15 are
          // never totalled.
          m_sum.Add(1);
          cd[2].heading = "Umsatz\r\nPlan";
          cd[2].MemberName = "UmsatzPlan";
          cd[2].width = 120;
          m_sum.Add(2);
          cd[3].heading = "EBITDA";
          cd[3].MemberName = "EBITDA";
          cd[3].width = 60;
          m_sum.Add(3);
          cd[4].heading = "EBIT";
          cd[4].MemberName = "EBIT";
          cd[4].width = 60;
          m_sum.Add(4);
          cd[5].heading = "Gewinn\r\nIst";
          cd[5].MemberName = "GewinnIst";
          cd[5].width = 60;
          m_sum.Add(5);
          cd[6].heading = "Gewinn\r\nPlan";
          cd[6].MemberName = "GewinnPlan";
          cd[6].width = 60;
          
          m_sum.Add(6);
          cd[7].heading = "EBIT-Marge";
          cd[7].MemberName = "EbitMarge";
          cd[7].width = 60;
            cd[7].format = teldarel.common.currency.percentoneoptionaldigit;
          cd[8].heading = "spezifischer\r\nDeckungsbeitrag";
          cd[8].MemberName = "SDB";
          cd[8].width = 120;
          m_sum.Add(8);
          cd[9].heading = "Eigenkapital\r\nbedarf";
          cd[9].MemberName = "EKBedarf";
          m_sum.Add(9);
          cd[10].heading = "Capital Employed";
          cd[10].MemberName = "CE";
          m_sum.Add(10);
          cd[11].heading = "ROCE";
          cd[11].MemberName = "ROCE";
          cd[11].width = 60;
          cd[11].format = teldarel.common.currency.percentoneoptionaldigit;
          cd[12].heading = "StdAbw\r\nUmsatz";
          cd[12].MemberName = "StdAbwUmsatz";
            cd[12].width = 60;

            cd[13].heading = "StdAbw\r\nEBIT";
          cd[13].MemberName = "StdAbwEBIT";
            cd[13].width = 60;
            cd[14].heading = "VaR EBIT";
          cd[14].MemberName = "VaREBIT";
          m_sum.Add(14);
            cd[14].width = 60;
            cd[15].heading = "Eigenkapitalrendite\r\nrisikoadjustiert";
          cd[15].MemberName = "EKRRA";
            cd[15].width = 130;
            cd[15].format = teldarel.common.currency.percentoneoptionaldigit;

          // Extra column i sits at fixedcolumns + i; format 2 gives percent with PercentEditor,
          // any other gives N2 with CellEditor, and the sum flag adds the column to the totals.
          for (int i = 0; i<extras.Count;++i)
          {
            var found = cd[i + ZalnoliaCtrlData.fixedcolumns];
            found.heading = extras[i].name;
            var ff = extras[i].format;
            if (ff == 1 ) 
                {
                    found.format = teldarel.common.currency.N2;
                    found.editor = new CellEditor(typeof(double));
                }
                else if (ff == 2)
                {
                    found.format = teldarel.common.currency.percentoneoptionaldigit;
                    found.editor = new PercentEditor(typeof(double));
                }
                else
                {
                    found.format = teldarel.common.currency.N2;
                    found.editor = new CellEditor(typeof(double));
                }
                if (extras[i].sum) m_sum.Add(i + ZalnoliaCtrlData.fixedcolumns);
          }
          
         base.MatrixSetup(cd, rs.Count + m_topmargin + m_bottommargin);  
                      
        }
        /// <summary>
        /// The last row gets a black top rule and read-only cells, so totals can't be typed over.
        /// </summary>
        public override void FormatRow(int line)
        {
            base.FormatRow(line);
            if (line == matrix.Rows-1)
            {
                for(int i = 0;i<matrix.Columns;++i)
                {
                    matrix[line, i].TopFrame = Pens.Black;
                    matrix[line, i].ReadOnly = true;
                }
            }
        }
        /// <summary>
        /// Fixed columns go back through their descriptions unless marked read-only; each extra
        /// cell is converted to double and stored by id via ExtraItem_set.
        /// </summary>
        public override void GetLine(int line, object b)
        {
           if (m_cd != null)
                {
                    for (int i = 0; i <= 15; ++i) {
                    if (!m_cd[i].bReadOnly)
                        m_cd[i].set_Value(b, matrix[line + m_topmargin, i].Value);
                }
                    for (int i = 0;i<=  m_extras.Count -1; ++i)
                    {
                        ((Beteiligung)b).ExtraItem_set(i,m_extras,Conversions.ToDouble( matrix[line + m_topmargin, i + ZalnoliaCtrlData.fixedcolumns].Value));
                    }
             }
        }
        /// <summary>
        /// Extras are read through the Beteiligung indexer, so one with no stored value shows 0.
        /// </summary>
        public override void SetLine(int line, object b)
        {
            if (m_cd != null)
                {
                    for (int i = 0; i <= 15; ++i)
                    {
                        matrix[line + m_topmargin, i].Value = m_cd[i].get_Value(b);
                    }
                    for (int i = 0; i <= m_extras.Count - 1; ++i)
                    {
                        matrix[line + m_topmargin, i + ZalnoliaCtrlData.fixedcolumns].Value = ((Beteiligung)b)[i + ZalnoliaCtrlData.fixedcolumns, m_extras];
                    }
                }
        }
        /// <summary>
        /// Edits in the totals row or in the name column skip the recalculation.
        /// </summary>
        public override void UpdateMargin(int row, int column)
        {
          if ( !((row>= matrix.Rows-1) | (column ==0)))
          {
            // Adds each non-null cell above the last row, so 100 and 50 under Umsatz Ist put 150
            // into the totals row.
            for(int i= 0;i<m_sum.Count;++i)
            {
                double sum =0;
                for (int j=0;j<=matrix.Rows-2;++j)  
                if (matrix[j,m_sum[i]].Value !=null) sum+=Conversions.ToDouble(matrix[j,m_sum[i]].Value);
                matrix[matrix.Rows-1, m_sum[i]].Value = sum;
            }
          }
        }
    }
    /// <summary>
    /// CreateObject supplies the blank Beteiligung used when the list adds a row.
    /// </summary>
    public class Beteiligungsliste : RowSetList<Beteiligung>
    {
        public Beteiligungsliste():base() { }
        protected override Beteiligung CreateObject()
        {
            return new Beteiligung();
        }
    }
}
