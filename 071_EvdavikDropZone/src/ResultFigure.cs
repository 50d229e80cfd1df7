namespace Evdavik.DropZone;

using System;
using System.Diagnostics;


/// <summary>
///  Results of language analysis and other measurements.
/// </summary>
[DebuggerDisplay("Resultfigure {key} {value}")]
[Serializable]
public class ResultFigure : System.IEquatable<ResultFigure>
{
    /// <summary>
    /// What measurement has occured.
    /// </summary>
    public ResultFigureType key { get; set; }

    /// <summary>
    /// Reading frame measurement result.
    /// </summary>
    public double value { get; set; }

    /// <summary>
    /// Creates a shallow copy.
    /// </summary>
    /// <returns>A simple clone of this ResultFigure instance.</returns>
    public ResultFigure Clone()
    {
        // A memberwise copy, so the clone's key and value are independent of this instance.
        return (ResultFigure)this.MemberwiseClone();
    }

    public bool Equals(ResultFigure rf)
    {
        if (rf == null)
            return false;

        // A shortcut for the same instance. Otherwise key must match exactly and value is compared
        // with Eq.
        if (ReferenceEquals(rf, this))
            return true;

        return key == rf.key && value.Eq(rf.value);
    }

    public override bool Equals(object obj)
    {
        return Equals(obj as ResultFigure);
    }

    public override int GetHashCode()
    {
        return (int)key;
    }
}
