/*
 * Reads document members as type T, looked up by typed key, by name or by member ID.
 */
using Evdavik.Framework.Serialization;

namespace Evdavik.Documents
{
    public interface IReadonlyDoc : IDoc
    {
        T Get<T>(Key<DocMbr,T> member);
        T Get<T>(string name);
        T Get<T>(IDType<DocMbr> member);
    }

}
