using System;
using System.Collections.Generic;
using System.Collections;
using System.Reflection;
using System.ComponentModel;
using Evdavik.Collections;
using System.Linq;
using System.Linq.Expressions;
using System.Drawing;

namespace Evdavik.Documents
{
	/// <summary>
	/// Declares the member specifications of an extension and creates its per-document members from
	/// them.
	/// </summary>
	public abstract class Extension : IExtensionServiceProvider
	{
		private readonly KeyedCollection<_Extension_> m_services = new KeyedCollection<_Extension_>();
		private readonly List<MemberSpecification> m_specifications;

		public Extension()
		{
			m_specifications = new List<MemberSpecification>();
			predefined = false;
		}

		public delegate void NotifyHandler(Extension sender);

		public event NotifyHandler Install;
		public event NotifyHandler Uninstall;
		public event NotifyHandler Load;
		public event NotifyHandler Unload;

		#region IExtensionServiceProvider Members
		public T GetService<T>(ExtensionKey<T> key) where T : class
		{
			return m_services.Get(key);
		}

		protected void SetService<T>(ExtensionKey<T> key, T value) where T : class
		{
			m_services.Set(key, value);
		}
		#endregion

		#region riders

		/// <summary>
		/// wird aufgerufen, nachdem die Daten von DocExtension geladen wurden
		/// hier kann nachbearbeitet werden
		/// </summary>
		/// <param name="de"></param>
		public virtual void AfterLoadData(DocExtension de)
		{
		}
		/// <summary>
		/// wird aufgerufen, bevor die Daten von DocExtension gespeichert werden
		/// hier kann zum Speichern aufbereitet werden
		/// </summary>
		/// <param name="de"></param>
		public virtual void BeforeSaveData(DocExtension de)
		{
		}
		public virtual void AfterLoadObject(IDocumentMember dm)
		{
		}

		public virtual object CreateDataObject(IWritableDocument doc, IDocumentMemberSpecification m)
		{
			return null;
		}

		public virtual Image GetImages()
		{
			return null;
		}

		public virtual Image GetImageStrip()
		{
			return null;
		}

		public int ImageOffset
		{
			get { return m_ImageOffset; }
			set { m_ImageOffset = value; }
		}

		public string DisplayName
		{
			get { return m_DisplayName; }
		}

		public virtual void OnLoad()
		{
			if (Load != null)
			{
				Load(this);
			}
		}

		public virtual void OnUnLoad()
		{
			if (Unload != null)
			{
				Unload(this);
			}
		}

		public virtual void OnInstall()
		{
			if (Install != null)
			{
				Install(this);
			}
		}

		public virtual void OnUninstall()
		{
			if (Uninstall != null)
			{
				Uninstall(this);
			}
		}

		public virtual void CheckInitialConfig() { }
		public virtual void CheckFinalConfig() { }
		#endregion

		#region --- Main Access to Members ---
		/// <summary>
		/// A string that already fits the target type is passed on; otherwise the type's
		/// TypeConverter parses it with the invariant culture, e.g. "3" for int gives 3.
		/// </summary>
		public static object MemberParameterConvert(string parameter, Type parametertype)
		{
			object ovparameter = parameter;
			if (!parametertype.IsAssignableFrom(ovparameter.GetType()))
			{
				ovparameter = TypeDescriptor.GetConverter(parametertype).ConvertFromInvariantString(parameter);
			}
			return ovparameter;
		}

		/// <summary>
		/// Only indexers with exactly one parameter are used; others give null.
		/// </summary>
		public static object ItemParameterResolve(object r, PropertyInfo p, string parameter)
		{
			if (p.GetIndexParameters().Length == 1)
				return p.GetValue(r, new Object[] { MemberParameterConvert(parameter, p.GetIndexParameters()[0].ParameterType) });
			return null;
		}

		public static object ItemParameterResolve(object r, MethodInfo m, string parameter)
		{
			if (m.GetParameters().Length == 1)
				return m.Invoke(r, new Object[] { MemberParameterConvert(parameter, m.GetParameters()[0].ParameterType) });
			return null;
		}

		/// <summary>
		/// Properties are tried before methods, both matched without regard to case; GetMethod
		/// throws AmbiguousMatchException when a name has several overloads.
		/// </summary>
		public static object ItemParameterResolve(object r, string member, string parameter)
		{
			PropertyInfo pi = r.GetType().GetProperty(member, BindingFlags.IgnoreCase | BindingFlags.Instance | BindingFlags.Public);
			if (pi != null)
			{
				return ItemParameterResolve(r, pi, parameter);
			}
			else
			{
				MethodInfo mi = r.GetType().GetMethod(member, BindingFlags.IgnoreCase | BindingFlags.Instance | BindingFlags.Public);
				if (mi != null)
				{
					return ItemParameterResolve(r, mi, parameter);
				}
			}
			return null;
		}

		/*  Entweder A) Member.Param hintereinander	{In Params wird als Param-String ein Datum erwartet...}
		 * 1) Member, der eine Property zurückgibt - ist Property indiziert, folgt als nächster String die IND für den GET
		 * 2) Member, der ein Feld zurückgibt
		 * 3) Member, der eine Methode mit Rückgabe zurückgibt - falls die Methode Parameter hat, wird der Nachfolgende String
		 *    als Param String (Daten) in die Methode geschickt...
		 *    
		 *  Oder B) Member,PARAM,...
		 * mit Param als primitiver Datentyp: First = member, args[1] = Primitive
		 * indizierte Property: sind dann 2 Member Definitionen hintereinander - article.Positionen,0
		 * Methode mit einem Parameter vom Typ primitiv (unsinnig), aber geht auch!
		 * */
		public virtual object PathResolve(object r, List<string> args)
		{
			// GetMember matches case exactly, unlike ItemParameterResolve, and takes only the
			// first of several members with that name.
			MemberInfo[] mis = r.GetType().GetMember(args[0]);
			if (mis.Length > 0)
			{
				MemberInfo mi = mis[0];
				switch (mi.MemberType)
				{
					case MemberTypes.Field:
						args.RemoveAt(0);
						return (mi as FieldInfo).GetValue(r);
					case MemberTypes.Property:
						if ((mi as PropertyInfo).GetIndexParameters().Length == 0)
						{
							args.RemoveAt(0);
							return (mi as PropertyInfo).GetValue(r, null);
						}
						else
						{
							// The indexer needs an argument as the next part, e.g. "Items/0".
							if (args.Count > 1 && (mi as PropertyInfo).GetIndexParameters().Length == 1)
							{
								object res = ItemParameterResolve(r, mi as PropertyInfo, args[1]);
								args.RemoveRange(0, 2);
								return res;

							}
						}
						break;
					case MemberTypes.Method:
						if ((mi as MethodInfo).GetParameters().Length == 0)
						{
							args.RemoveAt(0);
							return (mi as MethodInfo).Invoke(r, null);
						}
						else
						{
							// A one-parameter method takes the next part as its argument, e.g.
							// "Item/0", like the indexer.
							if (args.Count > 1 && (mi as MethodInfo).GetParameters().Length == 1)
							{
								object res = ItemParameterResolve(r, mi as MethodInfo, args[1]);
								args.RemoveRange(0, 2);
								return res;
							}
						}
						break;
				}
			}
			return null;
		}
		#endregion

		#region --- protected methods ---

		/// <summary>
		/// Vor CreateDoc aufrufen
		/// spec.Extension wird auf this gesetzt!!
		/// </summary>
		/// <param name="m"></param>
		protected void AddSpecification(MemberSpecification m)
		{
			// Must happen before CreateDocMember, which builds members from this list.
			m.Extension = this;
			m_specifications.Add(m);
		}
		/// <summary>
		/// Matches case exactly and removes only the first specification of that name.
		/// </summary>
		public void RemoveSpecification(string name)
		{
			for (int i = 0; i < m_specifications.Count; i++)
				if (m_specifications[i].MemberName == name)
				{
					m_specifications[i].Extension = null;
					m_specifications.RemoveAt(i);
					return;
				}
		}

		public virtual DocExtension CreateDocMember(IWritableDocument doc)
		{
			// An extension without specifications cannot take part in a document.
			if (m_specifications.Count == 0) throw new InvalidOperationException(string.Format("Extension {0} has no member specifications", m_DisplayName));
			if (m_specifications.Count == 1)
				return new SingleDocExtension(doc, this, m_specifications[0].CreateMember(doc));
			else
				return new MultipleDocExtension(doc, this, m_specifications.Select(x => x.CreateMember(doc)).ToArray());
		}

		public virtual void OnCurrentDocumentChange(IDocument doc)
		{
		}
		#endregion

		#region --- protected attributes ---
		protected string m_DisplayName;
		protected int m_ImageOffset;
		#endregion

		public DocTemplate DocTemplate { get; set; }

		#region --- public methods
		public bool HasMember(string key)
		{
			return m_specifications.Any(s => string.Equals(key, s.MemberName, StringComparison.OrdinalIgnoreCase));
		}

		public IEnumerable<IDocumentMemberSpecification> Specifications
		{
			get { return m_specifications; }
		}


		/// <summary>
		/// <see cref="Documents.DocTemplate.RegisterExtension(Extension, bool)"/>
		/// </summary>
		public bool predefined;
		#endregion
	}
}
