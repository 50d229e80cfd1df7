using System;

namespace Evdavik.Documents
{
    /// <summary>
    /// How a member may be changed and whether a read-only member is still saved.
    /// </summary>
    public enum Lability
    {
        Unknown,
        Writable,
        ReadOnlyUnsaved,
        ReadOnlySaved,
        // kinds of storage the member specifications set: stored in the XML document, computed and
        // written on save, computed and never stored
        OnXmlDocument,
        PhysicalSave,
        Transient
    }

    /// <summary>
    /// Describes how a member is created, merged, validated and loaded, and which older
    /// specifications it replaces.
    /// </summary>
    public interface IDocumentMemberSpecification
    {
        string MemberName { get; }
        string  ExternalName { get; }
        string  Version { get; }
        Lability Lability { get; }
        bool AutoCreate { get; }

        Type DataType { get; }


        IDocumentMerge Merger{ get; }

        IDocumentFragmentValidator Validator { get;  }

        /// <summary>
        /// Builds the initial data object for a new member in the given document.
        /// </summary>
        object CreateObject(IWritableDocument doc);

        void AfterLoadObject(IDocumentMember member);

        IDocumentMemberSpecification[] BackwardCompatibleSpecification { get; }

    }

    /// <summary>
    /// Typed specification whose CreateObject hides the untyped one.
    /// </summary>
    public interface IDocumentMemberSpecification<T> : IDocumentMemberSpecification
    {
        new T CreateObject(IWritableDocument doc);
    }
}
