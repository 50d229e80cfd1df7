namespace Evdavik.Aggr
{
    /// <summary>A node, paragraph or statement that shows one alternative (scenario) of the results; the parent passes its alternative down.</summary>
    public interface IAlternativeChild
    {
        int Alternative { get; set; }
    }
}
