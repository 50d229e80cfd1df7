/*
 * Contract for one part of an overall rating, exposing labels, values, a note and an int
 * conversion.
 */
namespace norlebex.gesamtrating
{
    public interface IRatingPart
    {
        string Label { get; }
        string id { get; }
        double DisplayValue { get; }
        double InternalValue { get; }
        string Note { get; }
        int ToLine();
    }
}
