/*
 * XML-serialisable document header recording which application wrote a document and which
 * extension members it held. On reading, setters store the incoming values in the reading* fields,
 * which WrittenBy* and WrittenAt expose. On writing, getters give the present state: the current
 * time, no config version, and a member list rebuilt from the global template. Legacy "member"
 * elements are turned into ExtensionMember entries when read.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using System.Reflection;

namespace Evdavik.Documents
{
	[System.Diagnostics.DebuggerDisplay("ExMember {member}")]
	public class ExtensionMember
	{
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

		public ExtensionMember()
		{
			// XmlSerializer uses this constructor; the default time is local time in
			// current-culture format, and a time attribute read from XML replaces it.
			time = System.DateTime.Now.ToString();
		}
		public ExtensionMember(string xmlname, Assembly dll, string member, string xmlversion)
		{
			this.member = member;
			// Library name and version come from the given assembly's name.
			this.library = dll.GetName().Name;
			this.libversion = dll.GetName().Version.ToString();
			this.xmlname = xmlname;
			this.xmlversion = xmlversion;
			time = System.DateTime.Now.ToString();
		}
	}

	public class BaseDocumentInfo
	{
		protected string readingappname;
		protected string readingappversion;
		protected string readingconfigversion;
		protected DateTime readingdate;
		protected ExtensionMember[] readingmemberlist;

		public ExtensionMember[] ReadMembers { get { return readingmemberlist; } }

		public virtual string appname { get { return readingappname; } set { readingappname = value; } }
		public virtual string appversion { get { return  readingappversion; } set { readingappversion = value; } }
		/// <summary>
		/// Writing emits no value here, while a value read in is kept for WrittenByConfigVersion.
		/// </summary>
		public virtual string configversion { get { return null; } set { readingconfigversion = value; } }
		/// <summary>
		/// Serialising writes the current time; the value read back is kept for WrittenAt.
		/// </summary>
		public DateTime docdata { get { return System.DateTime.Now; } set { readingdate = value; } }

		public string WrittenByAppname { get { return readingappname; } }
		public string WrittenByAppVersion {  get { return readingappversion; } }
		public string WrittenByConfigVersion { get { return readingconfigversion; } }
		public DateTime WrittenAt { get { return readingdate; } }

		[XmlArray]
		[XmlArrayItem("exmember",typeof(ExtensionMember))]
		public ExtensionMember[] members
		{
			get {
				DocTemplate t = Gouvernour.Template;
				if (t == null) return null;
				var spec = t.Specifications;

				List<ExtensionMember> aggr = new List<ExtensionMember>();
				// der gelesene Teil bleibt erhalten!
				if (readingmemberlist != null)
				{
					// Entries read from the file are kept unless a current specification has the
					// same external name ignoring case. For example, read {A, B} and specs {B, C}
					// give A (as read) followed by fresh B and C.
					aggr.AddRange(readingmemberlist.Where(
						old => !spec.Any(m => string.Equals(m.ExternalName, old.xmlname,StringComparison.OrdinalIgnoreCase))));
				}

				foreach (var m in spec)
				{
					// Each current specification is stamped with the entry assembly's name and
					// version.
					aggr.Add(new ExtensionMember(m.ExternalName, Assembly.GetEntryAssembly(), m.MemberName, m.Version));
				}
				return aggr.ToArray();
			}
			set { readingmemberlist = value; }
		}

		#region deprecated!!
		[XmlElement("member")]
		public Member[] oldmember
		{
			// Legacy elements are only read, never written back.
			get { return null; }
			// The old integer version becomes the string xmlversion.
			set { readingmemberlist = value == null ? null : value.Select(v => new ExtensionMember(v.xmlname, Assembly.GetEntryAssembly(), v.name, v.version.ToString())).ToArray(); }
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
		#endregion

	}
}
