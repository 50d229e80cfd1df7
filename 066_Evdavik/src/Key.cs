/*
 * Pairs an IDType with the element type stored under it, so lookups are typed while storage uses
 * only the index. Two keys are equal when their IDs match, and comparisons against strings go by
 * name, ignoring case.
 */
using System;

namespace Evdavik
{
	public abstract class Key<TID>
	{
		public readonly IDType<TID> ID;

		public abstract Type ElementType { get; }
		public abstract string Name { get; }

		protected Key(IDType<TID> id)
		{
			ID = id;
		}
	}

	public class Key<TID, TElementType> : Key<TID>, IEquatable<Key<TID, TElementType>>
	{
		/// <summary>
		/// The string converts to IDType&lt;TID&gt; through its implicit operator before reaching
		/// the base constructor.
		/// </summary>
		public Key(string name) : base(name) { }
		public Key(IDType<TID> id) : base(id) { }

		/// <summary>
		/// A key stands for its ID, so calls overloaded on Key and on IDType (e.g.
		/// IReadonlyDoc.Get&lt;T&gt;) resolve to the typed Key overload.
		/// </summary>
		public static implicit operator IDType<TID>(Key<TID, TElementType> key)
		{
			return key.ID;
		}

		public override string Name
		{
			get { return ID.Name; }
		}

		public override Type ElementType
		{
			get { return typeof(TElementType); }
		}

		/// <summary>
		/// Only key-to-string comparisons are overloaded; two keys compared with == use reference
		/// equality, so use Equals to compare IDs.
		/// </summary>
		public static bool operator ==(Key<TID, TElementType> first, string second)
		{
			return StringComparer.OrdinalIgnoreCase.Equals(first.Name, second);
		}
		public static bool operator !=(Key<TID, TElementType> first, string second)
		{
			return !StringComparer.OrdinalIgnoreCase.Equals(first.Name, second);
		}
		public static bool operator ==(string second, Key<TID, TElementType> first)
		{
			return StringComparer.OrdinalIgnoreCase.Equals(first.Name, second);
		}
		public static bool operator !=(string second, Key<TID, TElementType> first)
		{
			return !StringComparer.OrdinalIgnoreCase.Equals(first.Name, second);
		}

		public override bool Equals(object obj)
		{
			if (obj is string name)
				return StringComparer.OrdinalIgnoreCase.Equals(Name, name);
			if (obj is Key<TID, TElementType> other)
				return Equals(other);
			return false;
		}
		public bool Equals(Key<TID, TElementType> other)
		{
			return ID.Equals(other.ID);
		}
		public override int GetHashCode()
		{
			return ID.GetHashCode();
		}
	}

	/// <summary>
	/// The implicit string conversion lets settings keys be declared from literals, as CentralKey
	/// does for Central.
	/// </summary>
	public class SettingsKey<T> : Key<StID, T>
	{
		public SettingsKey(string name) : base(name) { }
		public SettingsKey(IDType<StID> id) : base(id) { }

		public static implicit operator SettingsKey<T>(string name)
		{
			return new SettingsKey<T>(name);
		}
	}
}
