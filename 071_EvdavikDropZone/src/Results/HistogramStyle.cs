namespace Evdavik.DropZone.Results
{
    /// <summary>
    /// Shape of a histogram's column layout.
    /// </summary>
    public enum HistogramStyle
    {
        unknown,
        equidistant,
        constant,
        wild,
        // 012: the linear scale of equal cluster widths
        Linear = equidistant
    }
}
