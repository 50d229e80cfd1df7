/*
 * Orders ListView rows by the text of one subitem column. If both cells parse as versions, they
 * are compared as versions; otherwise, if both parse as dates, as dates; otherwise as
 * culture-sensitive strings. Descending order flips the sign of the result.
 */
using System;
using System.Collections;
using System.Windows.Forms;

namespace SolroTo.Licensing.Client.License
{
    public class ListViewItemComparer : IComparer
    {
        /// <summary>
        /// Subitem index read from both items, so it must exist in every row being sorted.
        /// </summary>
        private int _col;
        private SortOrder _order;

        public ListViewItemComparer()
        {
            _col = 0;
            _order = SortOrder.Ascending;
        }
        public ListViewItemComparer(int column, SortOrder order)
        {
            _col = column;
            _order = order;
        }
        public int Compare(object x, object y)
        {
            int returnVal;
            string _SubItemX = ((ListViewItem)x).SubItems[_col].Text;
            string _SubItemY = ((ListViewItem)y).SubItems[_col].Text;

            // Version parsing is checked first so text like "1.2" that DateTime may also accept is
            // compared as a version, not a date.
            if (!(Version.TryParse(_SubItemX, out _) && Version.TryParse(_SubItemY, out _)) &&
                DateTime.TryParse(_SubItemX, out DateTime _DateTimeX) && // Eğer X ve Y Kolonu DateTime verisini içeriyorsa;
                DateTime.TryParse(_SubItemY, out DateTime _DateTimeY))
            {
                returnVal = DateTime.Compare(_DateTimeX, _DateTimeY);
            }
            else
            {
                // Reached when both cells parse as versions or either cell fails to parse as a date, e.g. "1.2.3" against
                // "Active".
                if (Version.TryParse(_SubItemX, out Version VersionX) && //Version verisiyle karşılaştırıyorsak
                    Version.TryParse(_SubItemY, out Version VersionY))
                {
                    // For example, 1.10 ranks above 1.9 here, while the strings "1.10" and "1.9"
                    // would sort the other way.
                    returnVal = (VersionX > VersionY) ? 1 : (VersionX == VersionY) ? 0 : -1;
                }
                else
                {
                    returnVal = String.Compare(_SubItemX, _SubItemY);
                }
            }
            // Only Descending negates, so SortOrder.None sorts like Ascending.
            if (_order == SortOrder.Descending)
            {
                returnVal *= -1;
            }
            return returnVal;
        }
    }
}
