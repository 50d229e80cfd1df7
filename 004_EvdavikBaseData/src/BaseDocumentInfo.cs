/*
 * Describes the application, date and extension members recorded in a saved document's header, in
 * a shape XmlSerializer can read and write. Each public getter reports the running application
 * (product name, product version, current time), while the setter, used on deserialization, stores
 * the value read from file in a separate reading field exposed through the WrittenBy* and
 * WrittenAt properties. The members list merges the specifications of the global template with
 * previously read entries the template no longer knows, so those entries survive a read-write
 * cycle. The oldmember property accepts an older element layout on read and converts it into the
 * same entry list.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;


namespace Evdavik.BaseData
{
	/// <summary>
	/// One header entry: member name, external XML name and version, plus the name and version of
	/// the assembly given and a creation time as a culture-formatted local-time string.
	/// </summary>
	[DebuggerDisplay("ExMember {member}")]
	public class ExtensionMember
	{
		/// <summary>
		/// Needed by XmlSerializer; the time set here is overwritten when the attribute is present
		/// in the file.
		/// </summary>
		public ExtensionMember()
		{
			time = DateTime.Now.ToString();
		}
		public ExtensionMember(string xmlname, Assembly dll, string member, string xmlversion)
		{
			this.member = member;
			library = dll.GetName().Name;
			libversion = dll.GetName().Version.ToString();
			this.xmlname = xmlname;
			this.xmlversion = xmlversion;
			this.time = DateTime.Now.ToString();
		}

		[XmlAttribute]
		public string member { get; set; }

		[XmlAttribute]
		public string xmlname { get; set; }
		[XmlAttribute]
		public string xmlversion { get; set; }

		[XmlAttribute]
		public string library { get; set; }
		[XmlAttribute]
		public string libversion { get; set; }

		[XmlAttribute]
		public string time { get; set; }
	}


	public class BaseDocumentInfo
	{
		public ExtensionMember[] ReadMembers { get { return readingmemberlist; } }

		#region reading
		protected string readingappname;
		protected string readingappversion;
		protected string readingconfigversion;
		protected DateTime readingdate;
		protected ExtensionMember[] readingmemberlist;

		#endregion

		/// <summary>
		/// Getter and setter are asymmetric: writing emits the current product name, reading stores
		/// the file's value in readingappname.
		/// </summary>
		public virtual string appname { get { return Application.ProductName; } set { readingappname = value; } }

		public virtual string appversion { get { return Application.ProductVersion; } set { readingappversion = value; } }

		public virtual string configversion
		{
			get
			{
				// With a null getter nothing is written for this value unless a subclass overrides
				// it.
				return null;
			}
			set
			{
				readingconfigversion = value;
			}
		}

		/// <summary>
		/// Always writes the current time; the value read from file is kept separately and exposed
		/// by WrittenAt.
		/// </summary>
		public DateTime docdata { get { return DateTime.Now; } set { readingdate = value; } }

		public string WrittenByAppname { get { return readingappname; } }

		public string WrittenByAppVersion { get { return readingappversion; } }

		public string WrittenByConfigVersion { get { return readingconfigversion; } }

		public DateTime WrittenAt { get { return readingdate; } }


		[XmlArray]
		[XmlArrayItem("exmember", typeof(ExtensionMember))]
		public ExtensionMember[] members
		{
			get
			{
				var temp = Documents.Template;
				// Without a global template the list is null and no array is written.
				if (temp == null) return null;
				var spec = temp.Specifications;

				var list = new List<ExtensionMember>();
				// Keeps read entries whose xmlname matches no current specification, ignoring
				// case; e.g. read entries "A","B" with specifications "a","C" give [B, a, C].
				if (readingmemberlist != null) list.AddRange(readingmemberlist.Where(old => !spec.Any(m => string.Equals(m.ExternalName,old.xmlname, StringComparison.OrdinalIgnoreCase))));
				foreach (var s in spec)
				{
					// Each current specification becomes a fresh entry stamped with the entry
					// assembly's name and version.
					list.Add(new ExtensionMember(s.ExternalName, System.Reflection.Assembly.GetEntryAssembly(), s.MemberName, s.Version));
				}
				return list.ToArray();
			}
			set
			{
				readingmemberlist = value;
			}
		}

		public class Member
		{
			[XmlAttribute]
			public string xmlname { get; set; }
			[XmlAttribute]
			public string name { get; set; }
			[XmlAttribute]
			public int version { get; set; }
		}

		[XmlElement("member")]
		public Member[] oldmember
		{
			// The getter returns null, so this layout is only ever read, never written.
			get { return null; }
			set
			{
				var ass = System.Reflection.Assembly.GetEntryAssembly();
				// The int version becomes a string, and library data comes from the running entry
				// assembly, not from the file.
				readingmemberlist = value?.Select(v => new ExtensionMember(v.xmlname, ass, v.name, v.version.ToString())).ToArray();
			}
		}


	}
}
