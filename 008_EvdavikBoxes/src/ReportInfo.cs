/*
 * Describes report layout: ReportLine rows carry format strings, a style, a condition and a bit
 * field of layout switches. ReportInfo and TableReportInfo carry page settings such as page
 * breaks, orientation and System.Drawing.Printing margins. TableReportInfo keeps its rows in a
 * list that XML sees as an array and that AddLine can grow one row at a time.
 */
using System;
using System.Drawing.Printing;
using System.Xml.Serialization;

namespace Evdavik.Boxes {

	public class ReportLine {
		[Flags]
		public enum flags : int {
			spanall = 1 << 0,
			isheader = 1 << 1,
			keeptogether = 1 << 2,
			withbenchmark = 1 << 3,
			empty = 1 << 4,
			disabled = 1 << 5,
		}

		protected flags m_flags;
		/// <summary>
		/// Same bit test as InputLine's: true only when all bits of mask are set.
		/// </summary>
		protected bool GetFlag(flags mask) { return (m_flags & mask) == mask; }

		protected void SetFlag(flags mask, bool value)
		{
			if (value)
				m_flags |= mask;
			else
				m_flags = m_flags & ~mask;
		}

		//-----------------------------------------
		[XmlAttribute("format")]
		public string formatstring;

		[XmlAttribute("content1")]
		public string formatcontent1;
		[XmlAttribute("content2")]
		public string formatcontent2;
		[XmlAttribute("content3")]
		public string formatcontent3;
		[XmlAttribute]
		public string Value;

		[XmlAttribute]
		public string style;

		[XmlAttribute]
		public string condition;

		/// <summary>
		/// Unlike InputLine's flags, these carry no DefaultValue attribute, so the serializer
		/// writes them out even when they are false.
		/// </summary>
		[XmlAttribute]
		public bool spanall
		{
			get { return GetFlag(flags.spanall); }
			set { SetFlag(flags.spanall, value); }
		}

		[XmlAttribute]
		public bool isheader
		{
			get { return GetFlag(flags.isheader); }
			set { SetFlag(flags.isheader, value); }
		}

		[XmlAttribute]
		public bool keeptogether
		{
			get { return GetFlag(flags.keeptogether); }
			set { SetFlag(flags.keeptogether, value); }
		}
		[XmlAttribute]
		public bool withbenchmark
		{
			get { return GetFlag(flags.withbenchmark); }
			set { SetFlag(flags.withbenchmark, value); }
		}

		[XmlAttribute]
		public bool empty
		{
			get { return GetFlag(flags.empty); }
			set { SetFlag(flags.empty, value); }
		}

		[XmlAttribute]
		public bool disabled
		{
			get { return GetFlag(flags.disabled); }
			set { SetFlag(flags.disabled, value); }
		}

		public ReportLine()
		{
			m_flags = 0;
		}

		public static ReportLine EmptyRow
		{
			get
			{
				// Returns a new row on every access, so callers may change it freely. Its m_flags
				// is spanall | empty = 1 | 16 = 17; setting keeptogether to false only restates
				// the cleared default.
				return new ReportLine() { keeptogether = false, spanall = true, empty = true };
			}
		}

	}

	public class ReportInfo {
		public string internalname;
		public bool pagebreakbefore, pagebreakafter, landscape, HorzCenter;
		public Margins outerpadding;
	}

	public class TableReportInfo : ReportInfo, INamedObject {
		public Margins innerpadding;

		protected string m_name;
		protected System.Collections.Generic.List<ReportLine> m_lines;
		public TableReportInfo() { m_lines = new System.Collections.Generic.List<ReportLine>(); }

		/// <summary>
		/// Name is implemented only explicitly and has no XML attribute, so it is reachable through
		/// INamedObject alone and is not serialized.
		/// </summary>
		string INamedObject.name { get { return m_name; } set { m_name = value; } }

		public void AddLine(ReportLine kl) { m_lines.Add(kl); }

		[XmlElement("ReportLine")]
		public ReportLine[] lines
		{ get { return m_lines.ToArray(); } set { m_lines.Clear(); if (value != null) m_lines.AddRange(value); } }
	}

}
