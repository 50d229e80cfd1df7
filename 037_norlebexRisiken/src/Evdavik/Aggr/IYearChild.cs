namespace Evdavik.Aggr
{
    /// <summary>A report part bound to one simulated year (set by the node that holds it).</summary>
    public interface IYearChild
    {
        int Year { get; set; }
    }
}
