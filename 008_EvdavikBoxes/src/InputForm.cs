/*
 * XML-serializable model for input forms and reports. An InputForm holds InputLine rows and
 * InputBox groups, and a Report holds ReportLine rows. Forms, boxes and reports implement
 * INamedObject, so NamedObjectCollection can index them by name without regard to case. InputLine
 * packs its boolean attributes into a single bit field through GetFlag and SetFlag. InputBox
 * checks every member name as soon as Lines is assigned, so a malformed name fails while the XML
 * is being read. It also picks the caption that matches the current resource culture each time
 * CurrentCaption is read.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Evdavik.Boxes {
	/// <summary>
	/// The name is the key that NamedObjectCollection uses when its items setter adds an element.
	/// </summary>
	public interface INamedObject {
		string name { get; set; }
	}

	public class InputLine {
		[Flags]
		protected enum flags : int {
			labelonly = 1 << 0,
			bold = 1 << 1,
			allownegative = 1 << 2,
			withquote = 1 << 3,
			separator = 1 << 4,
			disabled = 1 << 5,
			external = 1 << 6,
			rtf = 1 << 7,
		}

		protected flags m_flags;
		/// <summary>
		/// Returns true only when every bit in mask is set; with the single-bit masks used here,
		/// this is a plain bit test.
		/// </summary>
		protected bool GetFlag(flags mask) { return (m_flags & mask) == mask; }

		/// <summary>
		/// Sets or clears only the bits in mask and leaves the others as they are; for example,
		/// clearing bold from 34 gives 34 &amp; ~2 = 32.
		/// </summary>
		protected void SetFlag(flags mask, bool value)
		{
			if (value)
				m_flags |= mask;
			else
				m_flags = m_flags & ~mask;
		}
		//--------------------------------------------
		[XmlAttribute("member")]
		public string membername;

		[XmlAttribute("control")]
		public string controlname;

		[XmlAttribute("label")]
		public string label;

		[XmlAttribute("member2")]
		public string member2;

		[XmlAttribute("label2")]
		public string label2;

		[XmlAttribute("Minvalue")]
		public string Minvalue;

		[XmlAttribute("Maxvalue")]
		public string Maxvalue;

		[XmlAttribute]
		[System.ComponentModel.DefaultValue(false)]
		public bool labelonly
		{
			get { return GetFlag(flags.labelonly); }
			set { SetFlag(flags.labelonly, value); }
		}

		[XmlAttribute]
		[System.ComponentModel.DefaultValue(false)]
		public bool bold
		{
			get { return GetFlag(flags.bold); }
			set { SetFlag(flags.bold, value); }
		}

		/// <summary>
		/// DefaultValue(false) only tells the serializer to leave the attribute out when the value
		/// is false. The constructors still start with every flag cleared, so allownegative reads
		/// false until it is set.
		/// </summary>
		[XmlAttribute]
		[System.ComponentModel.DefaultValue(false)]
		public bool allownegative
		{
			get { return GetFlag(flags.allownegative); }
			set { SetFlag(flags.allownegative, value); }
		}

		[XmlAttribute]
		[System.ComponentModel.DefaultValue(false)]
		public bool withquote
		{
			get { return GetFlag(flags.withquote); }
			set { SetFlag(flags.withquote, value); }
		}

		[XmlAttribute]
		[System.ComponentModel.DefaultValue(false)]
		public bool separator
		{
			get { return GetFlag(flags.separator); }
			set { SetFlag(flags.separator, value); }
		}

		[XmlAttribute]
		[System.ComponentModel.DefaultValue(false)]
		public bool disabled
		{
			get { return GetFlag(flags.disabled); }
			set { SetFlag(flags.disabled, value); }
		}

		[XmlAttribute]
		[System.ComponentModel.DefaultValue(false)]
		public bool external
		{
			get { return GetFlag(flags.external); }
			set { SetFlag(flags.external, value); }
		}

		[XmlAttribute]
		[System.ComponentModel.DefaultValue(false)]
		public bool rtf
		{
			get { return GetFlag(flags.rtf); }
			set { SetFlag(flags.rtf, value); }
		}

		public InputLine()
		{
			m_flags = 0;
		}

		public InputLine(string member, string label)
		{
			m_flags = 0;
			this.membername = member;
			this.label = label;
		}
	}

	/// <summary>
	/// Names are compared with the invariant culture and case ignored, so "Main" and "MAIN" address
	/// the same entry.
	/// </summary>
	public class NamedObjectCollection<content> where content : class, INamedObject
	{
		protected Dictionary<string, content> m_list;
		public NamedObjectCollection()
		{
			m_list = new Dictionary<string, content>(StringComparer.InvariantCultureIgnoreCase);
		}

		public content this[string key]
		{
			get
			{
				content c;
				// A missing key yields null instead of the exception the dictionary's own indexer
				// would throw, and the setter overwrites any existing entry.
				if (m_list.TryGetValue(key, out c))
					return c;
				return default(content);
			}
			set { m_list[key] = value; }
		}

		public content[] items
		{
			// Returns a new array each time, so changing the array does not change the collection.
			get { content[] result = new content[m_list.Count]; m_list.Values.CopyTo(result, 0); return result; }
			set
			{
				// Replaces all entries. A duplicate name (case ignored) or a null name makes Add
				// throw, and the entries added before the failure stay in the collection.
				m_list.Clear();
				if (value != null)
				{
					foreach (content c in value)
						m_list.Add(c.name, c);
				}
			}
		}


	}

	public class InputCaption {
		string m_uncollapsed;
		string m_collapsed;

		[XmlAttribute]
		public string lang;
		[XmlAttribute]
		public string uncollapsed { get { return m_uncollapsed ?? m_collapsed; } set { m_uncollapsed = value; } }

		[XmlAttribute]
		public string collapsed { get { return m_collapsed ?? m_uncollapsed; } set { m_collapsed = value; } }

		[XmlAttribute]
		public string arg1;

		[XmlAttribute]
		public string arg2;

		[XmlAttribute]
		public string arg3;
	}


	public class InputBox : INamedObject {
		protected string m_name;

		[XmlAttribute("name")]
		public string name { get { return m_name; } set { m_name = value; } }

		protected bool m_resizable;

		[XmlAttribute("resizable")]
		public bool Resizable { get { return m_resizable; } set { m_resizable = value; } }

		protected bool m_collapsed;

		[XmlAttribute("collapsed")]
		public bool Collapsed { get { return m_collapsed; } set { m_collapsed = value; } }

		[XmlElement("caption")]
		public InputCaption[] captions;

		InputLine[] m_lines;

		[XmlElement("InputLine")]
		public InputLine[] Lines {
			get { return m_lines; }
			set
			{
				// The array is stored before it is checked, so when a name is rejected the
				// property already holds the rejected lines.
				m_lines = value;
				if (m_lines != null)
				{
					foreach (InputLine line in m_lines)
					{
						if (string.IsNullOrEmpty(line.membername))
						{
							throw new InvalidProgramException("InputLine without name Membername found");
						}
						string n = line.membername;
						for (int i = 0; i < n.Length; i++)
						{
							char c = n[i];
							// Only letters, digits (as char.IsLetterOrDigit defines them) and
							// underscore pass; "a_b1" is accepted, while "a-b" or "a b" throws.
							if (!char.IsLetterOrDigit(c) && c != '_')
							{
								throw new InvalidOperationException("InputLine membername=\"" + line.membername +
									"\" ist kein gültiger VariablenName");
							}
						}
					}
				}
			}
		}

		public InputBox()
		{
			m_resizable = true;
		}

		public InputCaption CurrentCaption
		{
			get
			{
				// Null or empty captions give null. Otherwise the first caption whose lang matches
				// the two-letter language code after lowercasing wins; a de-DE culture gives "de"
				// and matches lang="DE". With no match, the first caption is returned.
				if (captions == null)
					return null;
				if (captions.Length == 0)
					return null;

				// The culture is read again on each access, so the chosen caption follows later
				// changes to the resource culture.
				string twocharlang = Central.Instance.Get(Sole.Resources).Culture.TwoLetterISOLanguageName.ToLower();
				for (int i = 0; i < captions.Length; ++i)
					if (captions[i].lang != null && captions[i].lang.ToLower() == twocharlang)
						return captions[i];
				return captions[0];
			}
		}

	}

	public class InputForm : INamedObject {
		protected string m_name;

		[XmlAttribute("name")]
		public string name { get { return m_name; } set { m_name = value; } }

		[XmlElement("InputLine")]
		public InputLine[] lines;

		[XmlElement("InputBox")]
		public InputBox[] boxes;

		public InputForm()
		{
		}

		public InputForm(InputLine[] lines)
		{
			this.lines = lines;
		}

	}

	public class Report : INamedObject {
		protected string m_name;

		/// <summary>
		/// Explicit implementation of INamedObject; the public name property shares the same field.
		/// </summary>
		string INamedObject.name { get => m_name; set => m_name = value; }

		[XmlAttribute("name")]
		public string name { get => m_name; set => m_name = value; }

		public ReportLine[] lines;

		public Report()
		{
		}

	}

}
