using System.Collections.Generic;

namespace Evdavik.Collections
{
	/// <summary>
	/// Read access to a set of things kept by name and by interned ID (see BunchOfThings); an absent
	/// name reads as default.
	/// </summary>
	public interface IReadonlyBunchOfThings<TID, BaseThing> : IEnumerable<BaseThing>
	{
		BaseThing this[string member] { get; }
		BaseThing this[IDType<TID> member] { get; }
		bool ContainsKey(string member);
		bool ContainsKey(IDType<TID> member);
		int Count { get; }
	}

	/// <summary>
	/// Untyped variant holding objects.
	/// </summary>
	public interface IReadonlyBunchOfThings<TID> : IReadonlyBunchOfThings<TID, object>
	{
	}
}
