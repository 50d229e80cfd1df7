/*
 * Direction of a sort: ascending or descending.
 */
namespace norlebex.Risiken.data
{
    public enum SortOrder
    {
        Ascending,
        Descending
    }
}
