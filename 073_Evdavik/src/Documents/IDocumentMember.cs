/*
 * Describes one named member of a document: its data object with a change event, a modified flag,
 * its specification, its owning document and members kept for backward compatibility.
 */
using System.Collections.Generic;

namespace Evdavik.Documents
{
    public interface IDocumentMember
    {
        /// <summary>
        /// Name of the member.
        /// </summary>
        string Name { get; }
        bool IsModified { get; }
        object DataObject { get; set; }
        event DataObjectChangedHandler DataObjectChanged;
        IDocumentMemberSpecification Specification { get; }

        Dictionary<string, IDocumentMember> BackwardCompatibleMember { get; }
        IDocument Document { get; }

        void DocumentCreationFinished(IDocument doc);
        void ClearAll();
    }

    public interface IDocumentMember<T>
    {
        T TObject { get; set; }
    }
}
