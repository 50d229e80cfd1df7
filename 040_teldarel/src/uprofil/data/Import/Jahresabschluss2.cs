/*
 * Imports numbers from a cell array into a Jahresabschluss, with each ReportLine's formatcontent1
 * naming the member for its position. ImportJahresabschluss2 reads down one column, treats blanks
 * as zero, and collects errors instead of stopping. ImportJahresabschluss2Transponiert reads along
 * one row, takes its Name from that row's first cell, and stops at the first unconvertible cell.
 * When a direct write of EuESteuern fails, both set steuersatz through property templates instead.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Linq;

using teldarel.data;
using Evdavik.Properties;
using static teldarel.data.JAConfig;

namespace teldarel.uprofil.data.Import
{
	public class ImportJahresabschluss2
	{

        public class ImportError
        {
            public int Line { get; set; }
            public String Member { get; set; }
            public String Message { get; set; }
        }

		public ImportJahresabschluss2(Jahresabschluss j, Object[,] t, int column, List<ReportLine> lines)
		{
			this.ja = j;
            this.column = column;
			this.t = t;
            // ToList copies the list, so later changes to the caller's list do not affect Convert;
            // the ReportLine objects themselves are shared.
            this.lines = lines.ToList();
		}

		public IReadOnlyList<ImportError> Convert()
        {
            this.anyNonzero = false;

            List<ImportError> errors = new List<ImportError>();
            int line = 0;
            foreach (ReportLine rl in lines)
            {
                try
                {
                    // The counter advances for every ReportLine, even those with an empty
                    // formatcontent1, so the row always matches the list position. The first entry
                    // reads row 1, the third reads row 3, and row 0 is never read.
                    line++;
                    if (!String.IsNullOrEmpty(rl.formatcontent1))
                    {
                        ImportError error = Write(line, rl.formatcontent1);
                        if (error != null)
                            errors.Add(error);
                    }
                }
                catch(Exception ex)
                {
                    // An exception from one line, such as a string the converter cannot parse, is
                    // recorded with its row and member, and the loop goes on.
                    errors.Add(new ImportError() { Line = line,Member = rl.formatcontent1,Message = ex.Message });
                }
            }
            // Also reached for an empty list or when every member was skipped. The error then
            // carries the final counter, which equals the number of report lines, and a null
            // member.
            if(!anyNonzero)
                errors.Add(new ImportError() { Line = line, Message = "Import consists of Zeros only" });
            return errors;
		}

		protected ImportError Write(int line, String member)
        {
            // Members that IsWriteableMember rejects are skipped without an error. The exceptions
            // are EuESteuern and GewinnanteilBund, matched case-sensitively here, which are always
            // read.
            if (Jahresabschluesse.IsWriteableMember(this.ja,member) ||
                member == "EuESteuern" || member == "GewinnanteilBund")
            {
                // This AsDouble returns 0.0 for null or empty cells, so only other unconvertible
                // content produces the error below.
                double? value = this.AsDouble(line, this.column);

                if (!value.HasValue)
                    return new ImportError() { Line = line, Member = member, Message = t[line,column]?.ToString()+ " cannot be converted to a number" };

                // Every nonzero value counts toward anyNonzero (written or handled below).
                if (value != 0)
                    anyNonzero = true;
                // A failed write of any other member, including GewinnanteilBund, is dropped
                // without an error.
                if (!teldarel.data.Jahresabschluesse.WriteMemberIfPossible(this.ja, member,value.Value))
                {
                    // Mengengerüst - handle special case! EuE-Steuern in uProfil vorhanden!
                    if (String.Equals(member,"EuESteuern",StringComparison.OrdinalIgnoreCase))
                    {
                        PropertyValueTemplate templateSatz = this.ja.Template.GetTemplate("steuersatz");
                        PropertyValueTemplate templateErg = this.ja.Template.GetTemplate("ErgebnisVorSteuer");
                        // The ErgebnisVorSteuer template must exist, but its value is not used
                        // here. If EuESteuerFuerImport or SteuersatzFuerImport is missing, the
                        // steps stop early without an error.
                        if (templateSatz != null && templateSatz.Writeable && templateErg != null)
                        {
                            // write hidden properties
                            IPropertyAccessor<Double> accessorSteuerBetrag = this.ja.Template.GetTemplate("EuESteuerFuerImport")?.GetAccessor<Double>();
                            if (accessorSteuerBetrag != null)
                            {
                                accessorSteuerBetrag[this.ja] = value.Value;
                                PropertyValueTemplate templateSatzImport = this.ja.Template.GetTemplate("SteuersatzFuerImport");
                                if (templateSatzImport != null)
                                {
                                    IPropertyAccessor<Double> accessorSteuerSatzImport = templateSatzImport.GetAccessor<Double>();
                                    IPropertyAccessor<Double> accessorSteuerSatz = templateSatz.GetAccessor<Double>();

                                    // The amount has been stored before SteuersatzFuerImport is
                                    // read; that value is then copied into steuersatz.
                                    Double steuersatz = accessorSteuerSatzImport[this.ja];

                                    accessorSteuerSatz[this.ja] = steuersatz;

                                }
                            }
                        }
                    }
                }
            }
            return null;
        }

		/// <summary>
		/// A boxed double is returned as is, null or the empty string become 0.0, convertible
		/// values go through the converter, and anything else gives null. The column argument is
		/// ignored in favour of the field.
		/// </summary>
		protected double? AsDouble(int row, int column)
        {
            Object o = t[row, this.column];

            if (o is double)
            {
                return (double)o;
            }
            else if (o == null || String.Empty.Equals(o))
            {
                return 0.0;
            }
            else if (o!= null && dConverter.CanConvertFrom(o.GetType()))
            {
                return (double) dConverter.ConvertFrom(o);
            }
            return null;
		}

        bool anyNonzero;

        protected readonly List<ReportLine> lines;

		private static readonly TypeConverter dConverter = TypeDescriptor.GetConverter(typeof(double));

		protected readonly Jahresabschluss ja;
		protected readonly Object[,] t;
		protected readonly int column;
	}

    /// <summary>
    /// V2 Importer für Jahresabschluss. Importiert ein transponiertes Sheet, in welchem die "Columns" die Report-Zeilen sind.
    /// Die Werte von beispielsweise "Aktiva" sind dann in der ersten "row", der Spalte 0.
    /// </summary>
	public class ImportJahresabschluss2Transponiert
	{
        public String Name { get { return m_name; } }
		public ImportJahresabschluss2Transponiert(Jahresabschluss j, Object[,] t, int column, List<ReportLine> lines)
        {
            this.ja = j;
            this.column = column;
            this.t = t;
            // Stored without copying, unlike in ImportJahresabschluss2.
            this.lines = lines;
		}

		public int Convert()
        {
            // Here the column field selects a row of t: cell 0 of that row holds the name, and the
            // values follow along the same row.
            m_name = t[column, 0]?.ToString();

            // Starting at 1 and incrementing before use puts the first report line at index 2.
            // Indexes 0 and 1 are never read as values, and the third ReportLine reads t[column,
            // 4].
            int line = 1;
            foreach (ReportLine rl in this.lines)
            {
                line++;
                if (!String.IsNullOrEmpty(rl.formatcontent1))
                {
                    var success = Write(line, rl.formatcontent1);
                    // The failing index is returned and earlier writes stay in place. Because
                    // indexes start at 2, the final 0 can only mean success.
                    if (!success)
                        return line;
                }
            }
            return 0;
        }

		protected bool Write(int line, String member)
        {
            // EuESteuern gets no bypass here; a rejected member is skipped and counts as success.
            if (Jahresabschluesse.IsWriteableMember(this.ja, member))
            {
                // The arguments are swapped: the row is the column field, and the report position
                // is the array column. A null cell fails, because there is no zero default.
                double? value = this.AsDouble(column, line);

                if (!value.HasValue)
                    return false;
                if (!teldarel.data.Jahresabschluesse.WriteMemberIfPossible(this.ja, member, value.Value))
                {
                    // Mengengerüst - handle special case! EuE-Steuern in uProfil vorhanden!
                    if (String.Equals(member, "EuESteuern", StringComparison.OrdinalIgnoreCase))
                    {
                        PropertyValueTemplate template_satz = this.ja.Template.GetTemplate("steuersatz");
                        PropertyValueTemplate template_erg = this.ja.Template.GetTemplate("ErgebnisVorSteuer");

                        if (template_satz != null && template_satz.Writeable
                            && template_erg != null)
                        {
                            // The prior-year Verlustvortrag is fetched only when its template
                            // exists; otherwise 0 is subtracted.
                            double vorjahr_verlustvortrag = 0;
                            if (this.ja.Template.GetTemplate("Verlustvortrag") != null)
                                vorjahr_verlustvortrag = this.ja.VorjahrValue("Verlustvortrag");

                            IPropertyAccessor<Double> accessorSteuerSatz = template_satz.GetAccessor<Double>();
                            IPropertyAccessor<Double> accessorSteuerBetrag = template_erg.GetAccessor<Double>();
                            // The rate is the tax amount divided by ErgebnisVorSteuer minus the
                            // prior-year Verlustvortrag, so 300 / (1500 - 500) gives 0.3. A zero
                            // denominator yields an infinite or NaN rate, not an exception.
                            accessorSteuerSatz[this.ja] = value.Value / (accessorSteuerBetrag[this.ja] - vorjahr_verlustvortrag);
                        }
                    }
                }
            }
            return true;
		}

		protected double? AsDouble(int row, int column)
        {
            Object o = t[row, column];

            if (o is double)
            {
                return (double)o;
            }
            else if (o != null && dConverter.CanConvertFrom(o.GetType()))
            {
                return (double) dConverter.ConvertFrom(o);
            }
            return null;
		}

        /// <summary>
        /// Backs Name, which stays null until Convert runs, or when the name cell is null.
        /// </summary>
        protected String m_name;

		private static readonly TypeConverter dConverter = TypeDescriptor.GetConverter(typeof(double));

        protected readonly Jahresabschluss ja;
        protected readonly Object[,] t;
        protected readonly int column;
        protected readonly List<ReportLine> lines;
    }
}
