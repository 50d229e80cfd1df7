/*
 * Edits and renders the actual figures of one annual statement for a configurable list of
 * sections. Sections arrive as a comma-separated node switch. The first control() call builds or
 * reuses a shared input form for that section list and wires a Transferer between the form and the
 * statement's properties. Activate, Deactivate and Validating then use that transferer, and
 * SetData renders the statement with the document currency and the company size and branch index.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using Evdavik;
//using Evdavik.Transparency;
using Evdavik.Render;
using Evdavik.Controls;
//using Evdavik.Forms.NodeTypes;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Infrastructure;
using Evdavik.Basics;
using Evdavik.Services;
using teldarel.data;
using teldarel.MJPlanung;
using Evdavik.Nodes;
using Evdavik.Properties;
//using Evdavik.Forms;
//using Evdavik.Options;
//using Evdavik.Aggr.Transfer;
//using Evdavik.Extensions;

namespace norlebex.uprofil
{
	[Node ("IstGeneric", "Ist-Generic")]
	public class IstGenericNode : PrintableNode, IRendering, IJahresabschlussChild
	{
		/// <summary>
		/// Static and keyed by the joined Sections string, so every node instance with the same
		/// section list shares one form object.
		/// </summary>
		protected static readonly Dictionary<string, Forms.IstInput> m_formcache
			= new Dictionary<string, Forms.IstInput> ();
		protected Forms.IstInput form;
		protected Forms.Input.InputData m_data;
		protected RDoc doc;
		protected string[] m_sections;

		public override string FullName {
			get {
				return base.FullName + " " + Jahresabschluss.jahrgang;
			}
		}

		public Jahresabschluss Jahresabschluss {
			get {
				if (m_data != null)
					return (Jahresabschluss)m_data.j;
				return null;
			}
			set { m_data = new Forms.Input.InputData (value); }
		}

		public string JAID {
			get;
			set;
		}

		public override NodeID NodeUniqueID {
			get {
				return new NodeID ("#JA#\\\\" + JAID + "\\\\" + NodeName);
			}
		}

		/// <summary>
		/// The whole value is trimmed once before splitting, so " GuV,Bilanz " gives GuV and
		/// Bilanz, but "GuV, Bilanz" keeps a leading space on the second entry, and that space also
		/// becomes part of the cache key. A null value leaves the previous sections in place.
		/// </summary>
		[NodeSwitch ("Sections")]
		public string Sections {
			get { return string.Join (",", m_sections); }
			set {
				if (value != null) {
					var split = value.Trim ().Split (new char[] { ',' });
					if (split.Length > 0) {
						m_sections = split;
					}
				}
			}
		}

		public override void Activate ()
		{
			base.Activate ();
			// m_transfer exists only after control() has run, so control() must be called before
			// Activate.
			m_transfer.Disabled = false;
		}

		public override Control control ()
		{
			// The form and the transferer are created once per node; later calls return the same
			// form.
			if (form == null) {
				CreateForm ();
				m_transfer = new Transferer (form) {
					AutoUpdate = true
				};
				form.CreateTransferers (m_transfer, new Forms.Input.PropertyTransfer (m_data.j));
			}
			return form;
		}

		public virtual void CreateForm ()
		{
			Forms.IstInput f;
			// The cache key comes from the Sections getter, so m_sections must already be set when
			// the form is first requested.
			if (!m_formcache.TryGetValue (Sections, out f)) {
				f = new Forms.IstInput ((PropertyTemplate)m_data.j.Template, m_sections);
				m_formcache.Add (Sections, f);
			}
			form = f;
		}

		public override Paragraph CreateRenderInfo (bool printing)
		{
			return new Paragraph (new RenderIstJahresabschluss (false,true){ title = HeaderText }, this);
		}

		public override void Deactivate ()
		{
			base.Deactivate ();
			// The null check lets Deactivate run even if control() was never called.
			if (m_transfer!=null) m_transfer.Disabled = true;
		}

		protected override void OnSetDocument ()
		{
			base.OnSetDocument ();
			doc = new RDoc (m_document);
		}

		public void SetData (Paragraph ri)
		{
			// The Allgemeines block supplies the company size and branch index used for the
			// benchmark columns.
			var a = doc.doc.Get (UP.Allgemeines);
			((RenderIstJahresabschluss)ri [0]).SetData (new JJdoc (doc.currency, m_data.j, a.groesse, a.branchenindex));
		}

		public override void ToForm ()
		{
			// Data and currency go to the form before base.ToForm.
			form.Data = m_data;
			form.SetCurrency (doc.currency);
			base.ToForm ();
		}

		public override bool Validating ()
		{
			// The base result is kept, but form values are still written to the data even when
			// base validation fails.
			var ret = base.Validating ();
			m_transfer.FormToData ();
			return ret;
		}
	}
}
