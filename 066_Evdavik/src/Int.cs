/*
 * Wraps an int index tagged with a type parameter, so indices meant for different types cannot be
 * mixed at compile time; T plays no part at run time except in the debugger display.
 */
using System;
using System.Diagnostics;

namespace Evdavik
{
	[DebuggerDisplay("Int<{typeof(T).Name}> {Index}")]
	public readonly struct Int<T> : IEquatable<Int<T>>
	{
		public int Index { get; }

		public Int(int index)
		{
			Index = index;
		}

		/// <summary>
		/// Invalid is -1; default(Int&lt;T&gt;) is 0 and therefore valid.
		/// </summary>
		public static Int<T> Invalid
		{
			get { return new Int<T>(-1); }
		}

		public bool IsValid
		{
			get { return Index >= 0; }
		}

		public static bool operator ==(Int<T> t1, Int<T> t2)
		{
			return t1.Index == t2.Index;
		}
		public static bool operator !=(Int<T> t1, Int<T> t2)
		{
			return !(t1.Index == t2.Index);
		}

		public override bool Equals(object obj)
		{
			if (obj is Int<T> other)
				return Index == other.Index;
			return false;
		}
		public override int GetHashCode()
		{
			return Index.GetHashCode();
		}
		public bool Equals(Int<T> other)
		{
			return Index == other.Index;
		}
	}
}
