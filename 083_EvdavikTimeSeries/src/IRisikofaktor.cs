/*
 * Per-year value and growth rate, either indexed by year or bound to one year.
 */
namespace Evdavik.TimeSeries
{
    public interface IRisikofaktorYear
    {
        double value();
        double GrowthRate();
    }

    public interface IRisikofaktor
    {
        double this[int year] { get; }
        double GrowthRate(int year);
    }
}
