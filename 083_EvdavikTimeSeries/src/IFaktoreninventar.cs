/*
 * Looks up risk factors by key, either as a whole or bound to one year.
 */
using Evdavik.Documents;

namespace Evdavik.TimeSeries
{
    public interface IFaktoreninventar
    {
        IRisikofaktor this[string key] { get; }
        IRisikofaktorYear this[string key, int year] { get; }
        bool ContainsKey(string key);
    }
}
