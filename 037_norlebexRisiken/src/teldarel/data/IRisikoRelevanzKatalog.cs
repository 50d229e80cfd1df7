/*
 * Catalog entry for one relevance basis: five limit values, five option texts, a risk premium, and
 * Option, returning a class's text.
 */
namespace teldarel.data
{
    public interface IRisikoRelevanzKatalog
    {
        string basis { get; }

        float limit12 { get; }

        float limit23 { get; }

        float limit34 { get; }

        float limit45 { get; }

        float limit56 { get; }

        string option1 { get; }

        string option2 { get; }

        string option3 { get; }

        string option4 { get; }

        string option5 { get; }

        double risikopraemie { get; }

        string Option(relevanz r);
    }
}
