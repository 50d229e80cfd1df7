using Evdavik.Collections;

namespace Evdavik.Documents
{
	/// <summary>
	/// Raised by a member when its data object is replaced or loaded.
	/// </summary>
	public delegate void DataObjectChangedHandler(IDocumentMember sender);

	/// <summary>
	/// Anything whose members can be looked up by name or ID (what FastWrap and SafeWrap read).
	/// </summary>
	public interface IDoc
	{
		IReadonlyBunchOfThings<DocMbr, IDocumentMember> Member { get; }
	}

	/// <summary>
	/// A readable part of a document, the unit a merge reads from and writes into.
	/// </summary>
	public interface IDocumentFragment : IReadonlyDoc
	{
		string DocumentName { get; }
		object this[string name] { get; }
		object this[IDType<DocMbr> member] { get; }
	}

	/// <summary>
	/// A whole document; reading an absent member gives null, writing one throws.
	/// </summary>
	public interface IDocument : IDocumentFragment
	{
		new object this[string name] { get; set; }
		new object this[IDType<DocMbr> member] { get; set; }
	}

	/// <summary>
	/// Checks a document fragment for a member specification (MemberSpecification.Validator).
	/// </summary>
	public interface IDocumentFragmentValidator
	{
	}
}
