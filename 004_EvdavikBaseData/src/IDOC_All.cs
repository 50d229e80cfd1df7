using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Reflection;

namespace Evdavik.BaseData
{
	#region extension Infrastructure
	/// <summary>
	/// Handles the application
	/// of the <see cref="Extension"/> 
	///  for a <see cref="XMLBasedDocument"/>
	/// </summary>
	public abstract class DocExtension : IDocumentMemberProvider
	{
		/// <summary>
		/// Back-reference to the document
		/// </summary>
		protected readonly IDocument m_document;

		/// <summary>
		/// Back reference to the Extension
		/// </summary>
		protected readonly Extension m_extension;

		/// <summary>
		/// Constructor binds the doc and extension.
		/// </summary>
		public DocExtension(IDocument doc, Extension ext)
		{
			m_extension = ext;
			m_document = doc;
		}

		/// <summary>
		/// all members of the extension
		/// </summary>
		/// <returns></returns>
		public abstract IDocumentMember[] GetMember();

		/// <summary>
		/// wrapper function for document template call supports <see cref="IDocumentMemberProvider"/>&gt;<seealso cref="DocTemplate.HasMember"/>
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		public IDocumentMember GetMember(string key)
		{
			IDocumentMember ddi;
			if (GetDDI(key, out ddi)) return ddi;
			return null;
		}

		/// <summary>
		/// needed by the derived classes
		/// </summary>
		/// <param name="key"></param>
		/// <param name="DDI"></param>
		/// <returns></returns>
		protected abstract bool GetDDI(string key, out IDocumentMember DDI);

		/// <summary>
		/// used in several functions
		/// </summary>
		public IDocument document { get { return m_document; } }

		/// <summary>
		/// called after Document is completely loaded<para/>
		/// calls the attached Extension
		/// </summary>
		public virtual void AfterLoad()
		{
			m_extension.AfterLoadData(this);
		}

		/// <summary>
		/// called before the Document is saved<para/>
		/// calls the attached Extension
		/// </summary>
		public virtual void BeforeSave()
		{
			m_extension.BeforeSaveData(this);
		}

		/// <summary>
		/// read a registered data object
		/// </summary>
		public object this[string key]
		{
			get
			{
				IDocumentMember ddi;
				if (GetDDI(key, out ddi))
				{
					return ddi.DataObject;
				}
				return null;
			}
			set
			{
				IDocumentMember ddi;
				if (GetDDI(key, out ddi))
				{
					ddi.DataObject = value;
				}
				else
				{
					// Writing to an unknown key throws, while reading one returns null.
					throw new InvalidOperationException(string.Format("Member {0} nicht implementiert", key));
				}
			}
		}

		/// <summary>
		/// Evaluates a path of <paramref name="name"/> using '/' as delimiter<para/>
		/// with the binded <see cref="Extension"/>
		/// </summary>
		public object GetExtensionMemberPath(string name)
		{

			string[] Fragment = name.Split('/');
			// The first segment names the member. Example: "Cfg/Items/3" reads member Cfg, then
			// lets PathResolve take "Items" with the index "3".
			object res = this[Fragment[0]];
			if (res == null) return null;
			if (Fragment.Length == 1)
			{
				return res;
			}

			// args holds the segments after the member name that was just resolved, so PathResolve
			// starts with the next segment on the result.
			var args = Fragment.Skip(1).ToList();
			// Each PathResolve call must take at least one segment or return null, or this loop
			// never ends.
			while (res != null && args.Count > 0)
			{
				res = m_extension.PathResolve(res, args);
			}
			// A path counts as resolved only when every segment was taken. A null in between, or
			// leftover segments, gives null.
			if (args.Count == 0)
			{
				return res;
			}
			return null;
		}
	}

	/// <summary>
	/// variant for an extension with one <see cref="IDocumentMember"/>
	/// </summary>
	public class SingleDocExtension : DocExtension
	{
		/// <summary>
		/// the member
		/// </summary>
		protected readonly IDocumentMember m_data;
		/// <summary>
		/// needed by the <see cref="Extension.CreateDocMember(IWritableDocument)"/>
		/// </summary>
		internal SingleDocExtension(IDocument doc, Extension ext, IDocumentMember data)
				: base(doc, ext)
		{
			m_data = data;
		}


		/// <summary>
		/// implements
		/// </summary>
		/// <returns></returns>
		public override IDocumentMember[] GetMember()
		{
			return new IDocumentMember[] { m_data };
		}

		/// <summary>
		/// derived class
		/// </summary>
		/// <param name="key"></param>
		/// <param name="DDI"></param>
		/// <returns></returns>
		protected override bool GetDDI(string key, out IDocumentMember DDI)
		{
			if (string.Equals(key, m_data.Name, StringComparison.OrdinalIgnoreCase))
			{
				DDI = m_data;
				return true;
			}

			DDI = null;
			return false;
		}
	}

	/// <summary>
	/// variant for an extension with more than one <see cref="IDocumentMember"/>
	/// </summary>
	public class MultipleDocExtension : DocExtension
	{
		/// <summary>
		/// the member
		/// </summary>
		protected readonly Dictionary<string, IDocumentMember> m_data;

		/// <summary>
		/// needed by the <see cref="Extension.CreateDocMember(IWritableDocument)"/>
		/// </summary>
		internal MultipleDocExtension(IDocument doc, Extension ext, IDocumentMember[] data)
				: base(doc, ext)
		{
			// Member names must be unique, compared case-insensitively; a duplicate throws in
			// ToDictionary.
			m_data = data.ToDictionary((x) => x.Name, StringComparer.OrdinalIgnoreCase);
		}

		/// <summary>
		/// implements
		/// </summary>
		/// <returns></returns>
		public override IDocumentMember[] GetMember()
		{
			return m_data.Values.ToArray();
		}
		/// <summary>
		/// derived class
		/// </summary>
		/// <param name="key"></param>
		/// <param name="DDI"></param>
		/// <returns></returns>
		protected override bool GetDDI(string key, out IDocumentMember DDI)
		{
			return m_data.TryGetValue(key, out DDI);
		}
	}
	#endregion

	#region Template
	/// <summary>
	/// Container for <see cref="Extension"/>s
	/// </summary>
	public class DocTemplate
	{
		/// <summary>
		/// The registered <see cref="Extension"/>s
		/// </summary>
		protected List<Extension> m_extensions;

		/// <summary>
		/// Constructor
		/// </summary>
		public DocTemplate()
		{
			m_extensions = new List<Extension>();
		}

		/// <summary>
		/// add a <see cref="Extension"/>
		/// </summary>
		/// <param name="ext">the extension</param>
		public void RegisterExtension(Extension ext)
		{
			// An extension is bound to one template at a time; registering again overwrites the
			// back reference and adds it to the list a second time.
			ext.DocTemplate = this;
			m_extensions.Add(ext);
		}

		/// <summary>
		/// add a <see cref="Extension"/>
		/// </summary>
		/// <param name="ext">the extension</param>
		/// <param name="predefined">its a predefined extension - e.g. Document property or menu action</param>
		public void RegisterExtension(Extension ext, bool predefined)
		{
			ext.predefined = predefined;
			ext.DocTemplate = this;
			m_extensions.Add(ext);
		}

		/// <summary>
		/// Deactivates a <see cref="Extension"/>
		/// </summary>
		public void UnregisterExtension(Extension ext)
		{
			ext.DocTemplate = null;
			m_extensions.Remove(ext);
		}

		/// <summary>
		/// Calls all installed <see cref="Extension"/>
		/// </summary>
		public void LoadExtensions()
		{
			foreach (var extension in m_extensions)
			{
				extension.OnLoad();
			}
		}

		/// <summary>
		/// Calls all installed <see cref="Extension"/>
		/// </summary>
		public void CheckInitialConfig()
		{
			foreach (var extension in m_extensions)
			{
				extension.CheckInitialConfig();
			}
		}

		/// <summary>
		/// Calls all installed <see cref="Extension"/>
		/// </summary>
		public void CheckFinalConfig()
		{
			foreach (var extension in m_extensions)
			{
				extension.CheckFinalConfig();
			}
		}

		/// <summary>
		/// The installed extensions
		/// </summary>
		public Extension[] Extensions
		{
			get { return m_extensions.ToArray(); }
		}

		/// <summary>
		/// Checks the <see cref="Extension"/>s
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		public bool HasMember(string key)
		{
			foreach (var extension in m_extensions)
			{
				if (extension.HasMember(key)) return true;
			}
			return false;
		}

		/// <summary>
		/// enumerable
		/// </summary>
		public IEnumerable<IDocumentMemberSpecification> Specifications
		{
			get
			{
				return m_extensions.SelectMany((x) => x.Specifications);
			}
		}
	}
	#endregion

	#region Extension
	/// <summary>
	/// Extension to a XMLBasedDocument
	/// </summary>
	public abstract class Extension
	{
		/// <summary>
		/// the display name
		/// </summary>
		protected string m_DisplayName;

		/// <summary>
		/// the offset in the image strip
		/// </summary>
		protected int m_ImageOffset;

		/// <summary>
		/// Is a predefined extension, used in the documentproperties dialog box
		/// </summary>
		public bool predefined;

		/// <summary>
		/// back reference to the registering template
		/// </summary>
		public DocTemplate DocTemplate { get; set; }

		/// <summary>
		/// called on add to a DocTemplate
		/// </summary>
		public event NotifyHandler Install;

		/// <summary>
		/// called on remove from a DocTemplate
		/// </summary>
		public event NotifyHandler Uninstall;

		/// <summary>
		/// called on document Create/Load
		/// </summary>
		public event NotifyHandler Load;

		/// <summary>
		/// called on document Close
		/// </summary>
		public event NotifyHandler Unload;

		#region constructor
		/// <summary>
		/// Constructor
		/// </summary>
		public Extension()
		{
			m_specifications = new List<MemberSpecification>();
			predefined = false;
		}
		#endregion

		/// <summary>
		/// gives all options pages of an extension in the documentpropoerties dialog
		/// </summary>
		/// <returns></returns>
		public virtual Control[] OptionsPages(IFormOptions form, IDocument doc)
		{
			return null;
		}

		/// <summary>
		/// the root nodes of the extension for a navigation tree
		/// </summary>
		/// <param name="doc"></param>
		/// <param name="context">typically context lists form names of the foreground navigator case</param>
		/// <returns></returns>
		public virtual System.Windows.Forms.TreeNode[] GetRootNodes(IDocument doc, DocumentContext context)
		{
			return null;
		}

		/// <summary>
		/// Called from <see cref="DocExtension.AfterLoad"/>
		/// </summary>
		/// <param name="de"></param>
		public virtual void AfterLoadData(DocExtension de)
		{

		}
		/// <summary>
		/// Called from <see cref="DocExtension.BeforeSave"/>
		/// </summary>
		/// <param name="de"></param>
		public virtual void BeforeSaveData(DocExtension de)
		{

		}

		/// <summary>
		/// Called from <see cref="IDocumentMemberSpecification.AfterLoadObject"/>
		/// </summary>
		public virtual void AfterLoadObject(IDocumentMember dm)
		{

		}

		/// <summary>
		/// Called from <see cref="IDocumentMemberSpecification.CreateObject"/>
		/// </summary>
		public virtual object CreateDataObject(IWritableDocument doc, IDocumentMemberSpecification m)
		{
			return null;
		}

		/// <summary>
		/// control for an about page
		/// </summary>
		/// <returns></returns>
		public virtual Control GetAboutControl()
		{
			return null;
		}

		/// <summary>
		/// one picture stored in the resx-format
		/// </summary>
		public virtual Image GetImages()
		{
			return null;
		}

		/// <summary>
		/// 16x16 pixel stripe
		/// </summary>
		public virtual Image GetImageStrip()
		{
			return null;
		}

		/// <summary>
		/// Holds the Offset in the homeless images-strip.
		/// </summary>
		public int ImageOffset
		{
			get { return m_ImageOffset; }
			set { m_ImageOffset = value; }
		}

		/// <summary>
		/// A <see cref="System.ComponentModel.DisplayNameAttribute"/>-lookalike
		/// </summary>
		public string DisplayName { get { return m_DisplayName; } }

		/// <summary>
		/// just tracking
		/// </summary>
		public virtual void OnLoad()
		{
			if (Load != null) Load(this);
		}
		/// <summary>
		/// just tracking
		/// </summary>
		public virtual void OnUnLoad()
		{
			if (Unload != null) Unload(this);
		}
		/// <summary>
		/// just tracking
		/// </summary>
		public virtual void OnInstall()
		{
			if (Install != null) Install(this);
		}
		/// <summary>
		/// just tracking
		/// </summary>
		public virtual void OnUninstall()
		{
			if (Uninstall != null) Uninstall(this);
		}

		/// <summary>
		/// <seealso cref="DocTemplate.CheckInitialConfig"/>
		/// </summary>
		public virtual void CheckInitialConfig()
		{

		}

		/// <summary>
		/// <seealso cref="DocTemplate.CheckFinalConfig"/> 
		/// </summary>
		public virtual void CheckFinalConfig()
		{

		}

		/// <summary>
		/// convert string parameter to desired <paramref name="parametertype"/>
		/// </summary>
		/// <param name="parameter"></param>
		/// <param name="parametertype"></param>
		/// <returns></returns>
		public static object MemberParameterConvert(string parameter, Type parametertype)
		{
			object value = parameter;
			if (!parametertype.IsAssignableFrom(value.GetType()))
			{
				// The conversion uses the invariant culture. A string that does not parse throws
				// here, and so does a type with no converter from string.
				value = TypeDescriptor.GetConverter(parametertype).ConvertFromInvariantString(parameter);
			}
			return value;
		}

		/// <summary>
		/// try to get <paramref name="parameter"/> from a property with param
		/// </summary>
		/// <param name="r"></param>
		/// <param name="p"></param>
		/// <param name="parameter"></param>
		/// <returns></returns>
		public static object ItemParameterResolve(object r, PropertyInfo p, string parameter)
		{
			if (p.GetIndexParameters().Length == 1)
			{
				// index[param0]
				return p.GetValue(r, new[] { MemberParameterConvert(parameter, p.GetIndexParameters()[0].ParameterType) });
			}
			return null;
		}

		/// <summary>
		/// try to get <paramref name="parameter"/> from a method with param
		/// </summary>
		/// <param name="r"></param>
		/// <param name="m"></param>
		/// <param name="parameter"></param>
		/// <returns></returns>
		public static object ItemParameterResolve(object r, MethodInfo m, string parameter)
		{
			if (m.GetParameters().Length == 1)
			{
				// index[param0]
				return m.Invoke(r, new[] { MemberParameterConvert(parameter, m.GetParameters()[0].ParameterType) });
			}
			return null;
		}

		/// <summary>
		/// try to get 'r.[member[parameter]]'
		/// </summary>
		/// <param name="r"></param>
		/// <param name="member"></param>
		/// <param name="parameter"></param>
		/// <returns></returns>
		public static object ItemParameterResolve(object r, string member, string parameter)
		{
			PropertyInfo prop = r.GetType().GetProperty(member, BindingFlags.IgnoreCase | BindingFlags.Instance | BindingFlags.Public);
			if (prop != null)
			{
				return ItemParameterResolve(r, prop, parameter);
			}
			MethodInfo mi = r.GetType().GetMethod(member, BindingFlags.IgnoreCase | BindingFlags.Instance | BindingFlags.Public);
			if (mi != null)
			{
				return ItemParameterResolve(r, mi, parameter);
			}
			return null;
		}

		/// <summary>
		/// Use this to implement one of your own path extender
		/// </summary>
		/// <param name="r"></param>
		public virtual object PathResolve(object r, System.Collections.Generic.List<string> args)
		{
			// GetMember matches case-sensitively and takes the first public match, so with
			// overloads the first one found decides.
			var mi = r.GetType().GetMember(args[0]);
			if (mi.Length > 0)
			{
				var m = mi[0];
				switch (m.MemberType)
				{
					case MemberTypes.Field:
						args.RemoveAt(0);
						return (m as FieldInfo).GetValue(r);
					case MemberTypes.Property:
						if ((m as PropertyInfo).GetIndexParameters().Length == 0)
						{
							args.RemoveAt(0);
							return (m as PropertyInfo).GetValue(r, null);
						}
						else if (args.Count > 1 && (m as PropertyInfo).GetIndexParameters().Length == 1)
						{
							var n = ItemParameterResolve(r, m as PropertyInfo, args[1]);
							args.RemoveRange(0, 2);
							return n;
						}
						break;
					case MemberTypes.Method:
						if ((m as MethodInfo).GetParameters().Length == 0)
						{
							args.RemoveAt(0);
							return (m as MethodInfo).Invoke(r, null);
						}
						else if (args.Count > 1 && (m as MethodInfo).GetParameters().Length == 1)
						{
							var n = ItemParameterResolve(r, m as MethodInfo, args[1]);
							args.RemoveRange(0, 2);
							return n;
						}
						break;
				}
			}
			// Null means unresolved, and GetExtensionMemberPath then stops.
			return null;
		}

		#region support extension member charakteristik

		/// <summary>
		/// Access the containing <see cref="MemberSpecification"/>s
		/// </summary>
		private readonly List<MemberSpecification> m_specifications;

		/// <summary>
		/// add an <see cref="Extension"/> <see cref="MemberSpecification"/>
		/// </summary>
		/// <param name="m">the specification</param>
		protected void AddSpecification(MemberSpecification m)
		{
			m.Extension = this;
			m_specifications.Add(m);
		}

		/// <summary>
		/// use this to remove an extension from the document context<para/>
		/// does nothing if the name is unknown, check per <see cref="HasMember(string)"/>
		/// </summary>
		/// <param name="name"></param>
		public void RemoveSpecification(string name)
		{
			for (int i = 0; i < m_specifications.Count; i++)
			{
				// The name comparison here is case-sensitive, unlike HasMember, and only the first
				// match is removed.
				if (m_specifications[i].MemberName == name)
				{
					m_specifications[i].Extension = null;
					m_specifications.RemoveAt(i);
					return;
				}
			}
		}

		/// <summary>
		/// Called by the DocumentTemplate at the specific moment
		/// </summary>
		public virtual DocExtension CreateDocMember(IWritableDocument doc)
		{
			if (m_specifications.Count == 0)
			{
				throw new InvalidOperationException(string.Format("Extension {0} has no member specifications", m_DisplayName));
			}
			// One specification gives a SingleDocExtension and several give a
			// MultipleDocExtension. Every call creates new members.
			if (m_specifications.Count == 1)
			{
				return new SingleDocExtension(doc, this, m_specifications[0].CreateMember(doc));
			}
			return new MultipleDocExtension(doc, this, m_specifications.Select((x) => x.CreateMember(doc)).ToArray());
		}

		/// <summary>
		/// called when the current document changes
		/// </summary>
		/// <param name="doc"></param>
		public virtual void OnCurrentDocumentChange(IDocument doc)
		{
		}

		/// <summary>
		/// Checks the <see cref="Extension"/>s
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		public bool HasMember(string key)
		{
			return m_specifications.Any((s) => string.Equals(key, s.MemberName, StringComparison.OrdinalIgnoreCase));
		}

		/// <summary>
		/// Enumerable of <see cref="IDocumentMemberSpecification"/>s
		/// </summary>
		public IEnumerable<IDocumentMemberSpecification> Specifications
		{
			get { return m_specifications; }
		}
		#endregion

		/// <summary>
		/// <see cref="Install"/>
		/// </summary>
		public delegate void NotifyHandler(Extension sender);

	}
	#endregion
}
