/*
 * Edits and renders the profit and loss part of one annual statement. A single static input form
 * restricted to the GuV section is shared by all instances. The first control() call creates the
 * form if needed and attaches a Transferer bound to the statement's properties. Activation toggles
 * that transferer, and SetData renders only the GuV lines with the document currency and the
 * company size and branch index.
 */
using System;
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
//using Evdavik.Forms;
//using Evdavik.Options;
//using Evdavik.Aggr.Transfer;
//using Evdavik.Extensions;
using Evdavik.Properties;

namespace norlebex.uprofil
{
	[Node ("IstGuV", "Ist-Guv")]
	[Evdavik.Infrastructure.Attributes.Help("U4.html")]
	public class IstGuVNode : PrintableNode, IRendering, IJahresabschlussChild
	{
		/// <summary>
		/// Static, so every IstGuVNode uses the same form, built from the template of the first
		/// statement that requests it.
		/// </summary>
		protected static Forms.IstInput m_form;
		protected Forms.IstInput form;
		protected Forms.Input.InputData m_data;
		protected RDoc doc;
		private string m_id;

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

		public override void Activate ()
		{
			base.Activate ();
			// Activate and Deactivate both dereference m_transfer without a check, so control()
			// must have run before either is called.
			m_transfer.Disabled = false;
		}

		public override Control control ()
		{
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
			// Reuses the shared form when it exists; otherwise it creates the form, limited to the
			// GuV section, and stores it for later instances.
			form = m_form ?? (m_form = new Forms.IstInput ((PropertyTemplate)m_data.j.Template, new string[] { "GuV" }));
		}

		public override Paragraph CreateRenderInfo (bool printing)
		{
			// The flags select GuV rows only; the Bilanz rows are left out.
			return new Paragraph (new RenderIstJahresabschluss (true, false){ title = (string)Central.Instance.Translator () ["JA.Ist.Guv.Heading"] }, this);
		}

		public override void Deactivate ()
		{
			base.Deactivate ();
			m_transfer.Disabled = true;
		}

		public override string heading ()
		{
			return Central.Instance.Translator () ["JA.Ist.Guv.Heading"];
		}

		private void OnFormLoad (object sender, EventArgs e)
		{
		}

		protected override void OnSetDocument ()
		{
			base.OnSetDocument ();
			doc = new RDoc (m_document);
		}

		public void SetData (Paragraph ri)
		{
			var a = doc.doc.Get (UP.Allgemeines);
			((RenderIstJahresabschluss)ri [0]).SetData (new JJdoc (doc.currency, m_data.j, a.groesse, a.branchenindex));
		}

		public override void ToForm ()
		{
			// Data and currency must reach the form before base.ToForm.
			form.Data = m_data;
			form.SetCurrency (doc.currency);
			base.ToForm ();
		}
	}
}
