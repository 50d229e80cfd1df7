/*
 * Holds the user's extra columns and gives each new one the current m_nextid, then increases it by
 * one.
 */
using RowSet;

namespace norlebex.BeteiligungsControlling
{
    public class ColumnListe : RowSetList<ExtraColumn>
    {
       public int m_nextid;
        protected override ExtraColumn CreateObject()
        {
            return new ExtraColumn { id = m_nextid++ };
        }
        public ColumnListe() : base() { }

    }
}
