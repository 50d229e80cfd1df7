/*
 * Represents a name as an int index into a name table built with a case-insensitive ordinal
 * comparer. The table and the Added event are static per closed type, so IDType<Central> and
 * IDType<StID> keep separate indices. Equality, hashing and ordering use only Index; a negative
 * index means empty or invalid, and Name then reports "Invalid".
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace Evdavik
{
	[DebuggerDisplay("{ToString()}")]
	public struct IDType<T> : IEquatable<IDType<T>>, IComparable<IDType<T>>
	{
		private static readonly SingleIDDictionary myDict = new SingleIDDictionary();
		/// <summary>
		/// Empty is -1, while default(IDType&lt;T&gt;) has Index 0, which counts as valid.
		/// </summary>
		private static readonly IDType<T> m_empty = new IDType<T>(-1);

		public readonly int Index;

		public IDType(int index)
		{
			Index = index;
		}

		public static IDType<T> Empty
		{
			get { return m_empty; }
		}

		public bool IsEmpty
		{
			get { return Index < 0; }
		}
		public bool IsValid
		{
			get { return Index >= 0; }
		}

		public string Name
		{
			get
			{
				if (Index >= 0)
					return myDict[Index];
				return "Invalid";
			}
		}

		public bool Equals(IDType<T> other)
		{
			return Index == other.Index;
		}
		public override bool Equals(object obj)
		{
			if (obj is IDType<T> other)
				return Index == other.Index;
			return false;
		}
		public override int GetHashCode()
		{
			return Index;
		}
		/// <summary>
		/// Orders by index, not by name.
		/// </summary>
		public int CompareTo(IDType<T> other)
		{
			return Index - other.Index;
		}
		public override string ToString()
		{
			return string.Format("ID {0} {1}", Index, Name);
		}

		public static bool operator ==(IDType<T> id1, IDType<T> id2)
		{
			return id1.Index == id2.Index;
		}
		public static bool operator !=(IDType<T> id1, IDType<T> id2)
		{
			return !(id1.Index == id2.Index);
		}

		/// <summary>
		/// Raised through SingleIDDictionary.OnAdded when the table reports a new name.
		/// </summary>
		public static event Collections.IDDictionary<string>.AddedEventHander Added;

		private static void OnAdded(int id, string element)
		{
			Added?.Invoke(new Collections.AddedIDHandlerArguments<string>(id, element));
		}

		public static IDType<T> RegisterExplicit(string name)
		{
			return new IDType<T>(myDict[name]);
		}
		/// <summary>
		/// Uses the same table lookup as RegisterExplicit, so any string assigned to an IDType is
		/// resolved through the table.
		/// </summary>
		public static implicit operator IDType<T>(string name)
		{
			return new IDType<T>(myDict[name]);
		}
		public static implicit operator string(IDType<T> id)
		{
			return id.Name;
		}

		public static int TryGet(string name)
		{
			return myDict.TryGet(name);
		}
		public static IDType<T> GetIfExists(string name)
		{
			return new IDType<T>(myDict.TryGet(name));
		}
		public static bool Contains(string name)
		{
			return myDict.Contains(name);
		}
		public static IEnumerable<string> GetNames()
		{
			return myDict;
		}
		public static int IDCount
		{
			get { return myDict.Count; }
		}
		public static IEnumerable<KeyValuePair<string, int>> GetNameValuePairs()
		{
			return myDict.KeyValuePairs;
		}

		public static bool IsName(char c)
		{
			return char.IsLetterOrDigit(c) || c == '_';
		}
		/// <summary>
		/// An empty string passes, since All is true on an empty sequence; a null string throws.
		/// </summary>
		public static bool IsName(string c)
		{
			return c.All(IsName);
		}

		internal class SingleIDDictionary : Collections.IDDictionary<string>
		{
			public SingleIDDictionary()
				: base(StringComparer.OrdinalIgnoreCase)
			{ }
			protected override void OnAdded(int id, string element)
			{
				IDType<T>.OnAdded(id, element);
			}
		}
	}

	public class AbortID
	{
		/// <summary>
		/// Built through the implicit string conversion when AbortID is first initialized.
		/// </summary>
		public static readonly IDType<AbortID> regular = "regular";
		public static readonly IDType<AbortID> aborted = "aborted";
	}
}
