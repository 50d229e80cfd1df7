/*
 * Gives a histogram scale value equality: two scales are equal when Style and TotalCluster match
 * and ClusterWidth is nearly equal, while Minimum and Maximum are ignored. The hash therefore uses
 * only Style and TotalCluster, so widths that differ within tolerance still hash alike.
 */
namespace Evdavik.DropZone;

using Results;
using Evdavik.DropZone.Results;
using Evdavik.Numerics;
using System;
using System.Diagnostics;

/// <summary>
/// Describes how a histogram is scaled: its style, the width and number
/// of clusters, and the value range it covers.
/// </summary>
[DebuggerDisplay("HistogramScale {ToString()}")]
[Serializable]
public class HistogramScale : IEquatable<HistogramScale>
{
    public HistogramStyle Style { get; set; }
    public int TotalCluster { get; set; }
    public double ClusterWidth { get; set; }
    public double Minimum { get; set; }
    public double Maximum { get; set; }

    public HistogramScale() { }

    /// <summary>
    /// Minimum and Maximum stay at zero with this constructor.
    /// </summary>
    public HistogramScale(HistogramStyle style, double clusterWidth, int totalCluster)
    {
        this.Style = style;
        this.ClusterWidth = clusterWidth;
        this.TotalCluster = totalCluster;
    }

    public HistogramScale(HistogramStyle style, double clusterWidth, int totalCluster,
        double min, double max)
    {
        this.Style = style;
        this.ClusterWidth = clusterWidth;
        this.TotalCluster = totalCluster;
        this.Minimum = min;
        this.Maximum = max;
    }

    public override string ToString()
    {
        // TotalCluster does not appear in the text.
        return $"{Style} Min:{Minimum:#,##0.00} Max:{Maximum:#,##0.00} Step:{ClusterWidth:#,##0.00}";
    }

    public override bool Equals(object obj)
    {
        return Equals(obj as HistogramScale);
    }

    /// <summary>
    /// Example: a Style value of 2 with 10 clusters gives 794 ^ 10 = 784.
    /// </summary>
    public override Int32 GetHashCode() => ((int)Style * 397) ^ TotalCluster;

    public bool Equals(HistogramScale other)
    {
        if (other == null)
            return false;

        if (this.Style != other.Style)
            return false;

        if (this.TotalCluster != other.TotalCluster)
            return false;

        return ClusterWidth.NearlyEqual(other.ClusterWidth);
    }
}
