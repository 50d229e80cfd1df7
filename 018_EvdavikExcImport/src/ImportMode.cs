namespace Evdavik.ExcImport
{
    /// <summary>
    /// How imported values join the existing ones: Append after the last, Overwrite from a cutoff
    /// date (045 InsuranceImport uses the same two modes; 040 names them eAppend/eReplace).
    /// </summary>
    public enum ImportMode
    {
        Append,
        Overwrite,
        eAppend = Append,
        eReplace = Overwrite
    }
}
