/*
 * Maps enum keys to values, using an array indexed by the int value when the enum is dense and a
 * NullableDictionary otherwise. Example: three members with maximum 10 exceed 2 × 3, so Create
 * returns a dictionary; maximum 5 gives a 6-slot array.
 */
using System;
using System.Linq;
using System.Runtime.CompilerServices;

namespace Evdavik.Collections
{
	public class EnumDictionary<EnumType, ElementType> : IIndex<EnumType, ElementType> where EnumType : Enum
	{
		private ElementType[] m_items;
		public ElementType DefaultNotFoundElement { get; set; }

		private EnumDictionary(int length)
		{
			m_items = new ElementType[length];
		}

		public ElementType this[EnumType key]
		{
			get { return m_items[(int)(object)key]; }
			set { m_items[(int)(object)key] = value; }
		}
		public static IIndex<EnumType, ElementType> Create()
		{
			Type g = typeof(EnumType);
			if (!g.IsEnum)
				throw new InvalidOperationException();
			if (g.GetEnumUnderlyingType() != typeof(int))
				throw new NotSupportedException("only enum of type int are supported");
			var max = g.GetEnumValues().Cast<int>().Max();
			if (max > 2 * (g.GetEnumNames().Length))
				return new NullableDictionary<EnumType, ElementType>();
			return new EnumDictionary<EnumType, ElementType>(max + 1);
		}

	}
}
