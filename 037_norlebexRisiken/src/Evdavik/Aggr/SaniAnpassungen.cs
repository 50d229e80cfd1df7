namespace Evdavik.Aggr
{
    /// <summary>Triangular adjustment of a plan position (relative minimum, mode, maximum).</summary>
    public class SaniAnpassung
    {
        public double minimum, normal, maximum;
    }

    /// <summary>Triangular adjustments by position name (the third argument of the risk-matrix expressions).</summary>
    public class SaniAnpassungen : System.Collections.Generic.Dictionary<string, SaniAnpassung>
    {
        public SaniAnpassungen() : base(System.StringComparer.OrdinalIgnoreCase) { }
    }
}
