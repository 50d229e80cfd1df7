using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Evdavik;

namespace Evdavik.Documents
{
	public class DocTemplate
	{
		protected List<Extension> m_extensions;

		public DocTemplate()
		{
			m_extensions = new List<Extension>();
		}

		/// <summary>
		/// Unlike the overload, this leaves ext.predefined as it is.
		/// </summary>
		public void RegisterExtension(Extension ext)
		{
			ext.DocTemplate = this;
			m_extensions.Add(ext);
		}

		/// <summary>
		/// RegisterExtension(Extension ext, bool predefined) ohne migration 
		/// </summary>
		/// <remarks>Eine nicht vordefinierte Erweiterung baut ein Dokument nur auf, wenn die Daten in die Erweiterung
		/// geladen wurden.<br/> 
		/// Eine vordefinierte Erweiterung baut ein Dokument auf - und bleibt leer, wenn die entspr</remarks>
		/// <param name="ext">predefined = definierte Erweiterung wird immer zum Doc hinzugefügt</param>
		/// <param name="predefined"></param>
		public void RegisterExtension(Extension ext, bool predefined)
		{
			ext.predefined = predefined;
			ext.DocTemplate = this;
			m_extensions.Add(ext);
		}


		/// <summary>
		/// Clears the back reference before removing it from the list.
		/// </summary>
		public void UnregisterExtension(Extension ext)
		{
			ext.DocTemplate = null;
			m_extensions.Remove(ext);
		}

		public void LoadExtensions()
		{
			foreach (var ex in m_extensions)
			{
				ex.OnLoad();
			}
		}

		public void CheckInitialConfig()
		{
			foreach (var v in m_extensions)
			{
				v.CheckInitialConfig();
			}
		}
		public void CheckFinalConfig()
		{
			foreach (var v in m_extensions)
				v.CheckFinalConfig();
		}

		/// <summary>
		/// The live list, so registering while a caller enumerates makes that enumeration fail.
		/// </summary>
		public IEnumerable<Extension> Extensions { get { return m_extensions; } }

		public bool HasMember(string key)
		{
			foreach (Extension e in m_extensions)
			{
				if (e.HasMember(key)) return true;
			}
			return false;
		}

		/// <summary>
		/// Evaluated lazily on each enumeration, so it reflects the extensions and specifications
		/// present at that time.
		/// </summary>
		public IEnumerable<IDocumentMemberSpecification> Specifications
		{
			get
			{
				return m_extensions.SelectMany(x => x.Specifications);
			}
		}
	}
}
