/*
 * Enums for parameter editing, type and periodicity, plus the interface for a time-series
 * definition with its limits.
 */
using System;

namespace Evdavik.TimeSeries
{
    /// <summary>
    /// Flag values combine: all is negative|positive (0x3), positive_range equals positive, and
    /// insert (0x8) and remove (0x10) can be added on top.
    /// </summary>
    [Flags]
    public enum editable { none = 0x0, negative = 0x1, positive = 0x2, all = 0x3, custom = 0x4, positive_range = positive, insert = 0x8, remove = 0x10 }
    /// <summary>
    /// Formula and String are the same value, as are PROCESS and Double, so they cannot be told
    /// apart at runtime.
    /// </summary>
    public enum ParamType { Double, Bool, Cabinet, String, NonPublic, Formula = String, PROCESS = Double }
    public enum ParamPeriodicity { Permanent, Yearly, Custom, Global = Permanent, Value = Permanent, Periodic = Yearly }

    public interface ITSDef
    {
        string group { get; }
        string ID { get; }
        string label { get; }

        RFLimits Limits { get; }
        double? MaxValue { get; }
        double? MinValue { get; }
    }
}
