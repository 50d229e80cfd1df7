/*
 * Event data carrying the new sort order, fixed at construction and read-only afterwards.
 */
using System;

namespace norlebex.Risiken.data
{
    public sealed class SortOrderChangedEventArgs : EventArgs
    {
        public SortOrderChangedEventArgs(SortOrder sortOrder)
        {
            SortOrder = sortOrder;
        }

        public SortOrder SortOrder { get; }
    }
}
