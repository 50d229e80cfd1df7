/*
 * Supplies each relevance class's lower and upper bound percentages and its display text.
 */
namespace teldarel.data
{
    public interface IRisikoRelevanzSkala
    {
        double RelevanzObergrenzeProzent(relevanz relevanz);

        double RelevanzUntergrenzeProzent(relevanz relevanz);

        string RelevanzText(relevanz relevanz);
    }
}
