/*
 * Reads loan rows from a user-selected Excel range and adds the resulting credits to the current
 * document. ImportExcel shows the selection dialog and wraps the table in an ObjectImport cursor.
 * For each row it picks a credit type from column 1, then fills the credit and its phases column
 * by column, using CreateZins for interest definitions and CreateZahlungsweise for payment
 * intervals. A row that throws is reported with the cell last read and then dropped, and the
 * remaining rows still go through. ObjectImport also converts between Excel column letters,
 * 1-based column numbers and cell names.
 */
namespace norlebex.KreditSpiegel
{
  using System;
  using System.Collections.Generic;
  using System.Drawing;
  using System.Linq;
  using System.Windows.Forms;
  using norlebex.Divers;
  using norlebex.Risikofaktor;
  using Evdavik;
  using Evdavik.Documents;
  using Evdavik.ExcImport;
  using Evdavik.Services;
  using Evdavik.TimeSeries.Data;

  public static class ImportKredite
  {
    /// <summary>
    /// Field errors are handled per row, so one bad row is dropped while the rest still import; a
    /// missing Excel goes to the outer handlers.
    /// </summary>
    public static void ImportExcel()
    {
      try
      {
        var seltable = new SelectExcelTable();
        // A through AM is 39 columns, which matches the minimum width checked below.
        seltable.Range.Text = "A3:AM7";
        if (seltable.ShowDialog() == DialogResult.OK)
        {
          var list = new List<BaseKredit>();
          // The first cell of the range becomes the root, for example "A3" gives (1, 3), which
          // CellName uses to report positions.
          var data = new ObjectImport(seltable.ImportedTable(), ObjectImport.FromCellName(seltable.Range.Text.Split(':')[0]));
          // If the table is too narrow, no row is read, but the empty list is still passed to
          // AddKredite further down.
          if (data.m_data.GetLength(1) < 39)
          {
            Central.Instance.LocaleConsole().Prompt("ExcelImport.Error2", ConsoleCategory.Warning);
          }
          else
          {
            while (data.NextLine())
            {
              try
              {
                // An unrecognised type in column 1 gives null, and that row is skipped without any
                // message.
                BaseKredit kred = CreateKredit(data.String(1));
                if (kred != null)
                {
                  kred.bezeichnung = data.String(0);
                  kred.firma = data.String(4);
                  kred.bank = data.String(38);

                  kred.Hausbankkredit = data.Bool(2);
                  kred.Haftungskredit = data.Bool(3);
                  kred.nominal = data.Double(5);

                  kred.waehrung = data.String(6);

                  // A failing row throws here and is caught below, so only that row is dropped and
                  // the import continues with the next. EUR needs no risk factor (NonEuro.CreateKurs).
                  if (kred.waehrung != "EUR" && !RFSetup.CurrentDefinitions.IsCurrency(kred.waehrung))
                  {
                    throw new InvalidOperationException(string.Format("ungültige Währung {0}", kred.waehrung));
                  }

                  kred.anfang = data.Date(7);
                  kred.kalender = data.String(8);

                  // Column 9 is stored both as a percentage (divided by 100) and as an absolute
                  // amount; the text "absolut" in column 10 selects which one applies.
                  kred.RecoveryRate = new Recovery
                  {
                    Rate = data.Double(9) / 100.0,
                    IsAbsolute = data.Bool(10, "absolut"),
                    Absolute = data.Double(9)
                  };
                  kred.RecoveryRateSanierung = new Recovery
                  {
                    Rate = data.Double(11) / 100.0,
                    IsAbsolute = data.Bool(12, "absolut"),
                    Absolute = data.Double(11)
                  };
                  kred.Wertansatz = data.Double(13) / 100.0;
                  int phasenindex = 0;
                  DateTime pd = kred.anfang;

                  // Only the first phase can be repayment-free; it runs from the start date to the
                  // date in column 14 and takes its interest from columns 25 to 27 and 35.
                  if (kred.Phasen[phasenindex] is PhaseTilgungsfrei)
                  {
                    var phase = (PhaseTilgungsfrei)kred.Phasen[phasenindex];
                    phase.TotalLength = new DaySpan(kred.kalender, pd, data.Date(14));
                    // The next phase begins on the day after this one ends.
                    pd = data.Date(14).AddDays(1);

                    phase.Zinssatz = CreateZins(data, 25, 26, 27, 35);
                    phase.Zinszahlung = data.Bool(17, "je Periode");
                    phase.PeriodInMonths = CreateZahlungsweise(data.String(37));
                    if (phase is PhaseMezzanine)
                    {
                      (phase as PhaseMezzanine).fremdkapitalanteil = data.Double(21);
                      (phase as PhaseMezzanine).CashCoupon = CreateZins(data, 22, 23, 24, 34);
                    }
                    phasenindex++;
                  }

                  if (phasenindex < kred.Phasen.Length)
                  {
                    KreditPhase phase = kred.Phasen[phasenindex];
                    // The payment interval from column 18 is set only on the first phase that
                    // follows.
                    phase.PeriodInMonths = CreateZahlungsweise(data.String(18));

                    for (; phasenindex < kred.Phasen.Length; phasenindex++)
                    {
                      phase = kred.Phasen[phasenindex];
                      // Each remaining phase ends on the date in column 15; type-specific columns
                      // are then applied according to the phase's runtime type.
                      phase.TotalLength = new DaySpan(kred.kalender, pd, data.Date(15));
                      pd = data.Date(15).AddDays(1);
                      phase.Zinssatz = CreateZins(data, 28, 29, 30, 36);
                      if (phase is PhaseDispo)
                      {
                        (phase as PhaseDispo).Gewicht = data.Double(16);
                        (phase as PhaseDispo).uezins = CreateZins(data, 31, 32, 33, -1);
                      }

                      if (phase is PhaseSchluss)
                      {
                        (phase as PhaseSchluss).Abloese = 0;
                        (phase as PhaseSchluss).Erlass = 0;
                        (phase as PhaseSchluss).Final = true;
                        (phase as PhaseSchluss).Schlusstilgung = data.Double(20);
                      }

                      if (phase is PhaseAnnuitaet)
                      {
                        (phase as PhaseAnnuitaet).ProjectionPeriods = 0;
                      }

                      if (phase is PhaseTilgung)
                      {
                        (phase as PhaseTilgung).tilgungsbetrag = data.Double(19);
                      }
                    }
                  }

                  list.Add(kred);
                }
              }
              catch (Exception ex)
              {
                // CellName shows the last cell accessed, which is normally the one whose
                // conversion failed.
                Central.Instance.Console().Prompt(string.Format("Fehler in {0}, Zeile ignoriert\n{1}", data.CellName, ex.Message), ConsoleCategory.Error);
              }
            }
          }

          // The credits are added to the current document in one call, after all rows are done.
          var kinv = KS.Kredite.Wrap(Central.Instance.CurrentDocumentInformation().Document);
          kinv.Content.AddKredite(list);
        }
      }
      catch (SelectExcelWorkbook.ExcelNotFoundException)
      {
        Central.Instance.LocaleConsole().Prompt("AppExc.ExcelNotFound", ConsoleCategory.Warning);
      }
      catch (Exception ex)
      {
        Central.Instance.ErrorHandler().ReportError(ex);
      }
    }

    /// <summary>
    /// Builds an interest definition from four column indexes. The text "Festzins" becomes "FIX".
    /// Any other reference rate must be a known interest risk factor, otherwise it throws and the
    /// calling row is dropped.
    /// </summary>
    public static ZinsDefinition CreateZins(ObjectImport t, int refzins, int marge, int factor, int fixfromstart)
    {
      var zd = new ZinsDefinition
      {
        Festzins = t.Double(marge),
        FixFromStart = fixfromstart >= 0 && t.Bool(fixfromstart),
        Factor = t.Double(factor),
        Varzins = t.String(refzins)
      };
      if (zd.Varzins == "Festzins")
      {
        zd.Varzins = "FIX";
      }
      else
      {
        if (!RFSetup.CurrentDefinitions.IsInterest(zd.Varzins))
        {
          throw new InvalidOperationException(string.Format("ungültiger Zinssatz {0}", zd.Varzins));
        }
      }

      return zd;
    }

    /// <summary>
    /// Matches the type name without regard to case; any other text returns null.
    /// </summary>
    public static BaseKredit CreateKredit(string key)
    {
      switch (key.ToLower())
      {
        case "annuität":
          return KSSetup.CreateAnnuitaet();
        case "kontokorrent":
          return KSSetup.CreateDispo();
        case "tilgungskredit":
          return KSSetup.CreateTilgung();
        case "endfällig":
          return KSSetup.CreateEndKredit();
        case "mezzanine":
          return KSSetup.CreateMezzanine();
      }

      return null;
    }

    /// <summary>
    /// Converts a payment interval name to months, for example "quartalsweise" gives 3; unknown
    /// text falls back to 1.
    /// </summary>
    public static int CreateZahlungsweise(string key)
    {
      switch (key.ToLower())
      {
        case "monatlich":
          return 1;
        case "quartalsweise":
          return 3;
        case "halbjährlich":
          return 6;
        case "jährlich":
          return 12;
        default:
          return 1;
      }
    }

    /// <summary>
    /// A row cursor over the imported object table: NextLine advances, and the typed accessors read
    /// from the current row and remember the column so that CellName can locate a failure.
    /// </summary>
    public class ObjectImport
    {
      public object[,] m_data;

      public Point root;

      public ObjectImport(object[,] data, Point root)
      {
        this.m_data = data;
        // Starting at -1 means the first NextLine call moves to row 0.
        this.row = -1;
        this.root = root;
      }

      public int row { get; private set; }

      public int col { get; private set; }

      public bool NextLine()
      {
        this.row++;
        return this.row < this.m_data.GetLength(0);
      }

      public object this[int col]
      {
        get
        {
          // Recording the column here lets CellName name the cell after an exception.
          this.col = col;
          return this.m_data[this.row, col];
        }
      }

      public string String(int col)
      {
        return (this[col] ?? string.Empty).ToString();
      }

      /// <summary>
      /// This is an unboxing cast, so it throws unless the cell holds a double.
      /// </summary>
      public double Double(int col)
      {
        return (double)this[col];
      }

      public bool Bool(int col, string truestring)
      {
        return this.String(col) == truestring;
      }

      public bool Bool(int col)
      {
        return (bool)this[col];
      }

      /// <summary>
      /// The cell must hold an OLE Automation date number, which is converted to a DateTime.
      /// </summary>
      public DateTime Date(int col)
      {
        return DateTime.FromOADate((double)this[col]);
      }

      /// <summary>
      /// Bijective base-26, for example 28 gives remainder 1 ("B"), then (28-1)/26 = 1 gives "A",
      /// for "AB". Zero or a negative number gives an empty string.
      /// </summary>
      public static string GetExcelColumnName(int columnNumber)
      {
        int dividend = columnNumber;
        string columnName = string.Empty;
        while (dividend > 0)
        {
          int modulo = (dividend - 1) % 26;
          columnName = Convert.ToChar(65 + modulo).ToString() + columnName;
          dividend = ((dividend - modulo) / 26);
        }

        return columnName;
      }

      public static int TranslateColumnNameToIndex(string name)
      {
        int def = 0;
        // Letters are read from right to left with A = 1, for example "AM" is 13 + 1·26 = 39.
        char[] cs = Enumerable.Reverse(name.ToUpperInvariant().ToCharArray()).ToArray();
        for (int i = 0; i < cs.Length; i++)
        {
          int q = cs[i] - 64;
          def += i == 0 ? q : (q * (int)Math.Pow(26, i));
        }

        return def;
      }

      public static string GetCellName(int row, int col)
      {
        return string.Format("{0}{1}", GetExcelColumnName(col), row);
      }

      /// <summary>
      /// Splits at the first digit, for example "A3" gives column 1 and row 3. If the row part does
      /// not parse, the row is 0.
      /// </summary>
      public static Point FromCellName(string cell)
      {
        int tr = cell.IndexOfAny("0123456789".ToCharArray());
        int.TryParse(cell.Substring(tr), out int ix);
        return new Point(TranslateColumnNameToIndex(cell.Substring(0, tr)), ix);
      }

      public string CellName
      {
        get
        {
          // Adds the root to the zero-based position, for example root (1, 3) with row 2 and col
          // 38 gives "AM5".
          return GetCellName(this.row + this.root.Y, this.col + this.root.X);
        }
      }
    }
  }
}
