using System;

namespace Evdavik.DropZone
{
    /// <summary>
    /// The low byte selects the figure, as ResultMask shows. The higher bits are option flags.
    /// Mittelwert is 0, so it cannot be tested with HasFlag.
    /// </summary>
    [Flags]
    public enum ResultType
    {
        Mittelwert = 0x0000,
        StdAbw = 0x0002,
        Schiefe = 0x0004,

        Quantile = 0x0008,
        Histogram = 0x0010,

        ResultMask = 0x00ff,

        HistogramFatTail = 0x0200,
        HistogramVarColumns = 0x0400,
        HistogramSkipZeros = 0x0800,

        FixedLoops = 0x1000,
        ExcludeAborted = 0x4000,
        ReverseNiveau = 0x8000,
        Full = 0x010000,
        /// <summary>
        /// FullLoopwise and FullIndexed both include the Full bit 0x10000.
        /// </summary>
        FullLoopwise = 0x30000,
        FullIndexed = 0x050000,
        HalfPrec = 0x080000,
        CompleteSort = 0x100000,
        CustomTargetOnly = 0x200000,
        QualityCheck = 0x400000,
        // names the simulation reads the same flags under
        Verteilung = Full,
        /// <summary>keeps every loop's value (read back as a vector)</summary>
        Vector = Full,
        /// <summary>mean and quantiles of a simulated value</summary>
        simulated = Quantile,
        ValNZ = HistogramSkipZeros,
        singleprecision = HalfPrec,
        // names 084 (valuation) uses: plan values per scenario are their mean; the split-year risk
        // amount (SplittedLoop drops it into the slot, read as Summary.conditionalmw); summary = mean and quantiles, allvalues = every loop
        Planungen = Mittelwert,
        Splitted = Mittelwert,
        summary = Quantile,
        allvalues = Full,
        // risk-profile observation (084 RisikoprofilResult): quantiles and histogram of a number,
        // all loops kept only with KeepAll (Capacity)
        Metric = Quantile,
        Henge = Histogram,
        Alternative = Mittelwert,
        Capacity = Full,
        Repository = Mittelwert,
        Numeric = Mittelwert,
        // 043: mean and quantiles of a credit result
        Quantil = Quantile,
        // 077 (EBITDA of the restructuring frame): mean, deviation and quantiles
        Extend = StdAbw | Quantile
    }
}
