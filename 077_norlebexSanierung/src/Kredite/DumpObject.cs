namespace norlebex.Sanierung.Kredite
{
    /// <summary>Public fields and properties of an object as "name=value" text (debug rows of the credit valuation report).</summary>
    static class DumpObject
    {
        public static string ObjectToString(object o) => o == null ? string.Empty : string.Join("; ",
            System.Linq.Enumerable.Concat(
                System.Linq.Enumerable.Select(o.GetType().GetFields(), f => f.Name + "=" + f.GetValue(o)),
                System.Linq.Enumerable.Select(System.Linq.Enumerable.Where(o.GetType().GetProperties(), p => p.GetIndexParameters().Length == 0), p => p.Name + "=" + p.GetValue(o, null))));
    }
}
