namespace Evdavik.Aggr
{
    /// <summary>
    /// Goal seek ("Zielwertsuche"): a variable x that is moved and a computation that gives the
    /// target value for the current x.
    /// </summary>
    public static partial class ZielwertSuche
    {
        public interface IVariable
        {
            double Variable { get; set; }
        }

        public interface ICompute
        {
            double ComputeTarget(IVariable var);
        }
    }
}
