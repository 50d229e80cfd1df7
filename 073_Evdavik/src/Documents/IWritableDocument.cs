using Evdavik.Framework.Serialization;

namespace Evdavik.Documents
{
    /// <summary>
    /// Warning is set apart at 1000, so the lower values keep room for more states.
    /// </summary>
    public enum ValidationState
    {
        OK,
        SingleValue,
        Complex,
        Warning=1000,
        // shown, and the input is rejected (ValidationBinding)
        Critical
    }


    /// <summary>
    /// Adds writing and member creation to a readable document.
    /// </summary>
    public interface IWritableDocument:IDocument,IReadonlyDoc
    {
        /// <summary>
        /// Setzt oder erzeugt einen Wert im Dokument
        /// </summary>
        void Set<T>(Key<DocMbr,T> member, T value);
        /// <summary>
        /// Same as the typed-key overload, but the member is found by name.
        /// </summary>
        void Set<T>(string name, T value);
        void Set<T>(IDType<DocMbr> member, T value);

        /// <summary>
        /// Creates a member from its specification and adds it to this document.
        /// </summary>
        IDocumentMember CreateMember(IDocumentMemberSpecification specifiation);
    }
}
