/*
 * Chooses whether an impact is combined by addition or by multiplication.
 */
namespace norlebex.Risiken
{
    public enum ImpactType
    {
        add,
        multiply
    }
}
