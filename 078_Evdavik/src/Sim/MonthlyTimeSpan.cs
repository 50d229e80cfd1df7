/*
 * A duration counted in whole months, compared and ordered by that count alone. XmlSerializer
 * stores it as a single "months" attribute. The default value is zero months, which IsEmpty
 * reports as empty.
 */
using System;

using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Evdavik.Framework.Snapshot
{
	[Serializable]
	public struct MonthlyTimeSpan : IEquatable<MonthlyTimeSpan>, IXmlSerializable, IComparable<MonthlyTimeSpan>
	{
		public static readonly MonthlyTimeSpan Empty = new MonthlyTimeSpan();
		public static readonly MonthlyTimeSpan Month = new MonthlyTimeSpan(1);
		public static readonly MonthlyTimeSpan Year = new MonthlyTimeSpan(12);

		int m_months;
		public MonthlyTimeSpan(int months)
		{
			m_months = months;
		}

		public int Months => m_months;

		public bool IsEmpty => m_months == 0;

		public bool Equals(MonthlyTimeSpan other)
		{
			return m_months == other.m_months;
		}

		public XmlSchema GetSchema()
		{
			return null;
		}

		/// <summary>
		/// A missing or non-numeric attribute leaves the current value unchanged. Skip moves past
		/// the whole element, so the surrounding reader continues after it.
		/// </summary>
		public void ReadXml(XmlReader reader)
		{
			var atts = reader.GetAttribute("months");
			int t;
			if (!string.IsNullOrEmpty(atts))
			{
				if (int.TryParse(atts, out t))
				{
					m_months = t;
				}

			}
			reader.Skip();
		}

		public void WriteXml(XmlWriter writer)
		{
			writer.WriteAttributeString("months", m_months.ToString());
		}

		/// <summary>
		/// All four comparison operators go through this method, so ordering is by month count
		/// only.
		/// </summary>
		public int CompareTo(MonthlyTimeSpan other)
		{
			return Months.CompareTo(other.m_months);
		}

		public static bool operator <(MonthlyTimeSpan left, MonthlyTimeSpan right)
		{
			return left.CompareTo(right) < 0;
		}

		public static bool operator <=(MonthlyTimeSpan left, MonthlyTimeSpan right)
		{
			return left.CompareTo(right) <= 0;
		}

		public static bool operator >(MonthlyTimeSpan left, MonthlyTimeSpan right)
		{
			return left.CompareTo(right) > 0;
		}

		public static bool operator >=(MonthlyTimeSpan left, MonthlyTimeSpan right)
		{
			return left.CompareTo(right) >= 0;
		}
	}
}
