/*
 * Combinable flags for page break placement, so BetweenRisks | BetweenFields equals 3.
 */
using System;

namespace RiskExport
{
    [Flags]
    public enum PageBreak
    {
        None = 0x0000,
        BetweenRisks = 0x0001,
        BetweenFields = 0x0002
    }
}
