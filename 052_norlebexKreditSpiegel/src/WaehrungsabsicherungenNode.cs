using System.Windows.Forms;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Tree node listing the currency hedges (FormWaehrungsabsicherungen), one child node per hedge,
	/// kept up to date by WAAdded.
	/// </summary>
	[NodeAttribute("Waehrungsabsicherungen", "Währungsabsicherungen")]
	public class WaehrungsabsicherungenNode : FormNode
	{
		protected FormWaehrungsabsicherungen m_form;
		protected SafeWrap<Waehrungsabsicherungen> m_wa;

		public override Control control()
		{
			if (m_form == null)
				m_form = new FormWaehrungsabsicherungen(m_wa.Content, m_document);
			return m_form;
		}

		protected void OnWAAdded(Waehrungsabsicherung wa)
		{
			Nodes.Add(new Waehrungsabsicherungnode(wa, m_wa.Content, m_document));
		}

		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			m_wa = KS.Waehrungsabsicherungen.Wrap(m_document);
			foreach (Waehrungsabsicherung wa in m_wa.Content.absicherungen)
				OnWAAdded(wa);
			m_wa.Content.WAAdded += OnWAAdded;
		}

		public override void ToForm()
		{
			base.ToForm();
			control();
			m_form.Render();
		}
	}

	/// <summary>One hedge (FormWaehrungsabsicherung); its link in the list selects it, its deletion removes it.</summary>
	public class Waehrungsabsicherungnode : FormNode
	{
		protected FormWaehrungsabsicherung m_form;
		protected readonly Waehrungsabsicherung m_wa;
		protected readonly Waehrungsabsicherungen m_list;

		public Waehrungsabsicherungnode(Waehrungsabsicherung wa, Waehrungsabsicherungen list, IDocument doc)
			: base(wa.bezeichnung, 0, doc)
		{
			m_wa = wa;
			m_list = list;
			wa.Activate += OnSelfActivate;
			wa.Deleted += OnDelete;
		}

		public override Control control()
		{
			if (m_form == null)
				m_form = new FormWaehrungsabsicherung(m_document);
			return m_form;
		}

		public override void ToForm()
		{
			base.ToForm();
			control();
			m_form.wa = m_wa;
		}

		public override void FromForm()
		{
			base.FromForm();
			if (m_form != null) Rename(m_form.wa.bezeichnung);
		}

		/// <summary>A loaded hedge is in the list without its Deleted handler (AddWA sets it): it is taken out here.</summary>
		protected void OnDelete(Waehrungsabsicherung wa)
		{
			wa.Activate -= OnSelfActivate;
			wa.Deleted -= OnDelete;
			m_list.DeleteWA(wa);
			Parent.Nodes.Remove(this);
		}

		protected void OnSelfActivate()
		{
			if (TreeView != null)
				TreeView.SelectedNode = this;
		}
	}
}
