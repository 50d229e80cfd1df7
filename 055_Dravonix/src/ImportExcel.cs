/*
 * Imports rows from a two-dimensional cell array taken from an Excel range. Run walks the array's
 * first dimension, and ImportLine passes each row index to the subclass's ImportUserRow, keeping
 * the result if isValid accepts it. Any exception asks the user whether to skip the row or stop.
 * The range string serves only to turn a failing row and column offset back into a cell address
 * for that prompt, through SplitRange, StrToInt and PointToStr.
 */
using norlebex.Risikofaktor;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using norlebex.Risiken;

namespace Dravonix
{
    public abstract class ImportExcel<T>
    {
        private string my_range;
        protected int m_spalte;

        public object[,] t { get; private set; }

        public ImportExcel(object[,] excArray, string range)
        {
            t = excArray;
            // Trimmed because the error handler splits this string on ':' into the range's first
            // and last cell.
            my_range = range.Trim();
            source = new List<T>();
        }
        public List<T> source { get; protected set; }

        protected string GetString(int row, int column)
        {
            if (t[row, column] == null) return string.Empty;
            return t[row, column].ToString();
        }

        private bool ImportLine(int zeile)
        {
            // Reset per row so the message points at the column offset ImportUserRow had reached
            // when it threw.
            m_spalte = 0;
            try
            {
                T item = ImportUserRow(zeile);

                if (isValid(item))
                {
                    source.Add(item);
                }
            }
            catch (Exception ex)
            {
                string[] s = my_range.Split(':');
                string from = s[0];
                string to = s[1];
                Point VonPoint = SplitRange(from);
                Point BisPoint = SplitRange(to);
                // Example: range B3:F10, zeile 2 and m_spalte 1 give (1,3) plus (1,2), i.e. (2,5),
                // printed as C5.
                Point akt = new Point(VonPoint.X + m_spalte, VonPoint.Y + zeile);
                string AktuelleZelle = PointToStr(akt);
                string msg = string.Format("Es ist im Bereich {0} in Zelle {1} ein Fehler aufgetreten. Möchten Sie diese Zeile auslassen und Fortsetzen?",
                                        my_range, AktuelleZelle);
                // Yes drops the row and returns true, so Run goes on; No returns false and Run
                // stops, keeping rows already added.
                if (DialogResult.No == MessageBox.Show(msg,"Fehler",MessageBoxButtons.YesNo,MessageBoxIcon.Error))
                {
                    return false;
                }


            }
            return true;
        }

        /// <summary>
        /// Accepts every item by default; an override can drop rows without raising the prompt.
        /// </summary>
        public virtual bool isValid(T item) { return true; }
        public abstract T ImportUserRow(int zeile);

        public void Run()
        {
            for (int z = 0; z < t.GetLength(0); z++)
            {
                if (false == ImportLine(z))
                {
                    return;
                }
            }

        }

        protected double GetDouble(int row, int column, bool AllowEmpty)
        {
            // The cast unboxes, so a cell holding anything but a boxed double, such as a string or
            // an int, throws InvalidCastException and reaches ImportLine's prompt; with AllowEmpty
            // a null cell gives 0.
            if (AllowEmpty)
                return t[row, column] == null ? 0d : (double)t[row, column];
            return (double)t[row, column];
        }

        protected Point SplitRange(string range)
        {
            string charTeil = string.Empty; string intTeil = string.Empty;
            Point retour = new Point();
            // The first digit splits the reference into letters and row number, e.g. B3 gives
            // Point(1,3); a reference lacking letters or digits stays (0,0).
            for (int i = 0; i < range.Length; i++)
            {
                if (Char.IsNumber(range[i]))
                {
                    charTeil = range.Substring(0, i);
                    intTeil = range.Substring(i);
                    break;
                }
            }
            if (!string.IsNullOrEmpty(charTeil) && !string.IsNullOrEmpty(intTeil))
            {
                int x = StrToInt(charTeil.ToUpper());
                int y = Int32.Parse(intTeil);
                retour = new Point(x, y);
            }
            return retour;
        }

        protected int StrToInt(string input)
        {
            if (!String.IsNullOrEmpty(input))
            {
                // Turns the last one or two letters into a zero-based column: A is 0, Z is 25, AB
                // is 1 + 26 * 1 = 27.
                int i = (byte)input[input.Length - 1] - 65;
                if (input.Length > 1)
                    i += 26 * ((byte)input[input.Length - 2] - 65 + 1);
                return i;
            }
            else return 0;
        }

        protected string PointToStr(Point pt)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            // Inverse of StrToInt: 27 gives 27 / 26 + 64 = 'A' and 27 % 26 + 65 = 'B', so AB,
            // followed by the row number.
            if (pt.X > 25)
            {
                sb.Append(Convert.ToChar(pt.X / 26 + 65 - 1));
                sb.Append(Convert.ToChar(pt.X % 26 + 65));
            }
            else
            {
                sb.Append(Convert.ToChar((byte)pt.X + 65));
            }
            sb.Append(pt.Y);

            return sb.ToString();
        }


    }
    public class ImportRow
    {
        public double LfdNr { get; set; }
        public string ProzessID { get; set; }
        public string ProzessName { get; set; }
        public string RiskID { get; set; }
        public string RisikoName { get; set; }
        public string Abteilung { get; set; }
        public bool DoNotUse { get; set; }
        public double EintrWahrscheinlkeit { get; set; }
        public bool Gleichverteilt { get; set; }

        public double FinanzSchadenMin { get; set; }
        public double FinanzSchadenRel { get; set; }
        public double FinanzSchadenMax { get; set; }
        public double RepIndex { get; set; }
        public double RepC1 { get; set; }
        public double RepC2 { get; set; }
        public double RepC3 { get; set; }

        public string MassnahmenID { get; set; }
        public string MassnahmeName { get; set; }
        public double PraeKosten { get; set; }
        public double ReaKosten { get; set; }

        public double MassEintrWahrscheinlkeit { get; set; }
        public double MassFinanzSchadenMin { get; set; }
        public double MassFinanzSchadenRel { get; set; }
        public double MassFinanzSchadenMax { get; set; }
        public double MassRepIndex { get; set; }
        public double MassRepC1 { get; set; }
        public double MassRepC2 { get; set; }
        public double MassRepC3 { get; set; }
    }
}
