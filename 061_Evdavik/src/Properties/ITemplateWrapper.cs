/*
 * Contract for producing read-only copies of a PropertyProvider and exposing the source template.
 */
using System.Runtime.Serialization.Formatters.Binary;

namespace Evdavik.Properties {
    public interface ITemplateWrapper {
        PropertyProvider CreateReadonlyCopy(PropertyProvider source);
        bool IsReadonly { get; }
        ProviderTemplate SourceTemplate { get; }
    }
}
