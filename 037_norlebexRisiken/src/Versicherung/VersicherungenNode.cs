using System.Windows.Forms;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Services;
using teldarel.data;

namespace norlebex.Risiken.Versicherung
{
	/// <summary>
	/// The insurances by category (FormVersicherungen), one child node per category of the catalogue;
	/// a category's button selects its node.
	/// </summary>
	[Evdavik.Infrastructure.Attributes.Node("Versicherungen", "Versicherungen")]
	public class VersicherungenNode : Evdavik.Nodes.FormNode
	{
		protected FormVersicherungen m_form;
		protected SafeWrap<Versicherungen> m_vers;

		public override Control control()
		{
			if (m_form == null)
			{
				m_form = new FormVersicherungen();
				m_form.KategorieClick += OnKategorieClick;
			}
			return m_form;
		}

		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			m_vers = RI.Versicherungen.Wrap(m_document);
			foreach (Versicherungskategorie k in VersicherungExtension.versicherungskategorien.items)
				Nodes.Add(new VersicherungsKategorieNode(k, m_vers, m_document));
		}

		/// <summary>The button's data is the category's place in the catalogue, which is its node's.</summary>
		protected void OnKategorieClick(int kategorie)
		{
			if (TreeView != null) TreeView.SelectedNode = Nodes[kategorie];
		}

		public override void ToForm()
		{
			base.ToForm();
			control();
			m_form.SetData(m_vers.Content);
		}
	}

	/// <summary>A category's policies (FormVersicherungsKategorie); a new or deleted policy goes into or out of the document's insurances.</summary>
	public class VersicherungsKategorieNode : Evdavik.Nodes.FormNode
	{
		protected FormVersicherungsKategorie m_form;
		protected readonly int m_kategorie;
		protected readonly SafeWrap<Versicherungen> m_vers;

		public VersicherungsKategorieNode(Versicherungskategorie kategorie, SafeWrap<Versicherungen> vers, IDocument doc)
			: base(kategorie.name, 0, doc)
		{
			m_kategorie = kategorie.index;
			m_vers = vers;
		}

		public override Control control()
		{
			if (m_form == null)
			{
				m_form = new FormVersicherungsKategorie(m_kategorie);
				m_form.VInsert += (i, v) => m_vers.Content.Add(v);
				m_form.VDelete += (i, v) => m_vers.Content.Remove(v);
			}
			return m_form;
		}

		public override void ToForm()
		{
			base.ToForm();
			control();
			m_form.SetData(m_vers.Content.kategorie(m_kategorie), m_document.Risikoinventar().Risiken, m_document.Currency());
		}

		public override void FromForm()
		{
			base.FromForm();
			m_form?.GetData();
		}
	}
}
