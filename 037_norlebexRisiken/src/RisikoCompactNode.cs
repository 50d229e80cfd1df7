/*
 * Each class here is a tree node that ties a form control to data in the current document. The
 * document's data is wrapped in OnSetDocument, control() creates the form on first use, ToForm
 * loads data into it and FromForm reads edits back, so a form must exist before ToForm or FromForm
 * touch it. A static form field means one control is shared by every node of that class, and each
 * ToForm reloads it for the node being shown. RisikoKategorieNode.CreateNode gives one risk to all
 * IRisikoChild nodes under a new child and links them with a shared tab list. The tab ids match
 * the NodeUniqueID format, so a tab click can jump to the matching node. JATreeEdit inserts and
 * deletes annual statements across the actual and plan lists, which it treats as one list.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Commands;
using Evdavik.Properties;
using Evdavik.Services;
using System.Windows.Forms;
using teldarel.data;
using Evdavik.Render;
using Evdavik.Nodes;
using SA = Evdavik.Aggr;

namespace norlebex.Risiken
{
	[Evdavik.Infrastructure.Attributes.Node("RisikoCompact", "Risiko-Compact (einseitig)")]
	public class RisikoCompactNode : Evdavik.Nodes.FormNode, IRisikoChild, DDT.IDragSource, DDT.IDragDropNode
	{
		/// <summary>
		/// One form instance is shared by every RisikoCompactNode and gets filled again on each
		/// ToForm.
		/// </summary>
		protected static norlebex.Risiken.Forms.RisikoCompact m_form;
		protected Risiko m_risiko;
		protected SafeWrap<teldarel.data.RisikoRelevanz> m_relevanz;

		public RisikoCompactNode()
		{
			SetAttribute("IsChildTemplate", true);
		}

		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			m_relevanz = RI.Risikorelevanz.Wrap(m_document);
		}
		/// <summary>
		/// The id has the form "#RISK#\{risk id}\{NodeName}", for example "#RISK#\42\RisikoCompact"
		/// for risk 42. RisikoKategorieNode builds tab data in the same format so it can find this
		/// node. Reading the id before a risk is assigned throws.
		/// </summary>
		public override NodeID NodeUniqueID
		{
			get
			{
				if (m_risiko == null)
				{
					throw new InvalidOperationException("Risiko not set");
				}
				else
				{
					return new Evdavik.Nodes.NodeID(String.Format("#RISK#\\{0}\\{1}", m_risiko.id, NodeName));
                }
			}
		}
		public override string heading()
		{
			if (m_risiko != null)
			{
				return m_risiko.bezeichnung();
			}
			else
			{
				return base.heading();
			}
		}

		/// <summary>
		/// The form is created on first access, so FromForm's direct use of m_form depends on
		/// ToForm having read Form first.
		/// </summary>
		public static Forms.RisikoCompact Form
		{
			get
			{
				if (m_form == null)
				{
					m_form = new Forms.RisikoCompact();
				}
				return m_form;
			}

		}
		public override Control control()
		{
			return Form;
		}
		public override string FullName
		{
			get
			{
				return "Risiko " + m_risiko.titel;
			}
		}

		public override void ToForm()
		{
            base.ToForm();
			// The form's attachment control edits the risk's attachment ids, and FromForm writes
			// them back.
			Form.AttachmentControl1.AttList = m_risiko.attId;
			
			// A new relevance service is built from the document's current relevance data on every
			// load, so the form always works with current data.
			var rel = Document.Get(RI.Risikorelevanz);
			var rs = new norlebex.Risiken.data.RisikoRelevanzService(m_document, rel, new teldarel.data.RisikoRelevanzSkala(rel), true);

			Form.SetRisiko(m_risiko, Document.Currency(), rs);
		}

		public override void FromForm()
		{
            base.FromForm();
			m_risiko.attId = m_form.AttachmentControl1.AttList;
		}

		teldarel.data.Risiko IRisikoChild.Risiko
		{
			// The old risk's events are unhooked before the switch, so renaming or activating a
			// previous risk no longer affects this node. OnRename then sets the node text to the
			// new title right away.
			set
			{
				if (m_risiko != null)
				{
					m_risiko.Rename -= OnRename;
					m_risiko.Activate -= OnActivatePage;
				}
				m_risiko = value;
				if (m_risiko != null)
				{
					m_risiko.Rename += OnRename;
					m_risiko.Activate += OnActivatePage;
					OnRename();
				}
			}
			get
			{
				return m_risiko;
			}
		}
		private void OnRename()
		{
			Text = m_risiko.titel;
		}

		/// <summary>
		/// The compact node keeps no tab list and ignores the items it is given.
		/// </summary>
		void IRisikoChild.SetTabItems(TabItems items, int CurSel)
		{
		}

		public override Report GetReport(ParagraphCreationArguments args)
		{
			teldarel.data.Risikoinventar ri = m_document.Risikoinventar();
			RenderInfo info = new RenderRisikoMappe(m_risiko, new RDoc(Document), ri);
			return new Report(info);
		}

		/// <summary>
		/// Raised by the risk's Activate event. It selects this node in the tree when the node is
		/// attached to one, whatever page number is passed.
		/// </summary>
		protected void OnActivatePage(int page)
		{
			if (TreeView != null)
			{
				TreeView.SelectedNode = this;
			}
		}

		#region IDragSource Members

		/// <summary>
		/// The risk goes into the drag data twice: as a moveablerisk object under "rn.data" and as
		/// its text under "rn.data.xml".
		/// </summary>
		IDataObject DDT.IDragSource.CreateDragData()
		{
			DataObject ret = new DataObject();
			moveablerisk mrisk = new moveablerisk(m_risiko);
			ret.SetData("rn.data", mrisk);
			ret.SetData("rn.data.xml", mrisk.text);
			return ret;
		}

		/// <summary>
		/// After a move, the node removes itself from its parent's node collection.
		/// </summary>
		void DDT.IDragSource.DeleteSource()
		{
			Parent.Nodes.Remove(this);

		}

		#endregion

		#region IDragDropNode Members

		/// <summary>
		/// Only moving is offered, which matches DeleteSource removing the original.
		/// </summary>
		public DragDropEffects GetAllowedEffects()
		{
			return DragDropEffects.Move;
		}

		#endregion
	}

	[Evdavik.Infrastructure.Attributes.Help("A8.html")]
	[Evdavik.Infrastructure.Attributes.Node("RUeberwachung", "Risikoüberwachung")]
	public class RisikoUeberwachungNode : Evdavik.Nodes.FormNode, IRisikoChild
	{
		protected static norlebex.Risiken.Forms.RisikoUeberwachung m_form;
		protected Risiko m_risiko;

		/// <summary>
		/// The tab list and this node's position in it are kept so ToForm can pass them to the
		/// shared form, even if the form is created after SetTabItems ran.
		/// </summary>
		private TabItems m_tabitems;
		private int m_cursel;

		public override NodeID NodeUniqueID
		{
			get
			{
				if (m_risiko == null)
				{
					throw new InvalidOperationException("Risiko not set");
				}
				else
				{
					return new Evdavik.Nodes.NodeID(String.Format("#RISK#\\{0}\\{1}", m_risiko.id, NodeName));
                }
			}
		}
		public override string FullName
		{
			get
			{
				return Text + " " + m_risiko.titel;
			}
		}

        public static Forms.RisikoUeberwachung Form
		{
			get
			{
				if (m_form == null)
				{
                    m_form = new Forms.RisikoUeberwachung();
				}
				return m_form;
			}

		}
		public override Control control()
		{
			return Form;
		}

		teldarel.data.Risiko IRisikoChild.Risiko
		{
			// Unlike RisikoCompactNode, this setter subscribes to no risk events.
			set { m_risiko = value; }
			get { return m_risiko; }
		}

		void IRisikoChild.SetTabItems(TabItems items, int CurSel)
		{
			m_tabitems = items;
			m_cursel = CurSel;
			// If no form exists yet, the values are kept and ToForm applies them later.
			if (m_form != null)
			{
				m_form.SetTabItems(items, CurSel);
			}
		}

		public override string heading()
		{
			if (m_risiko != null)
			{
				return m_risiko.bezeichnung();
			}
			else
			{
				return base.heading();
			}
		}
		public override void ToForm()
		{
            base.ToForm();
			// The risk and its tab bar are loaded again on each show because the form is shared.
			Form.SetDocument(m_document, m_risiko);
			Form.SetTabItems(m_tabitems, m_cursel);
		}

		/// <summary>The last review's date reaches the risk when its picker is validated: leaving the page or saving validates it.</summary>
		public override void FromForm()
		{
			base.FromForm();
			m_form?.ValidateChildren();
		}
	}


    [Evdavik.Infrastructure.Attributes.Help("A8.html")]
	[Evdavik.Infrastructure.Attributes.Node("Risikomassnahme", "Risikomassnahme")]
	public class RisikoMassnahmeNode : Evdavik.Nodes.FormNode, IRisikoChild
	{
		protected static norlebex.Risiken.Forms.RisikoMassnahme m_form;
		protected SafeWrap<teldarel.data.Versicherungen> m_versicherungen;
		protected SafeWrap<Evdavik.Formatting.INumberConvertible<double>> m_currency;
		/// <summary>
		/// Holds the index of the measure last selected for this node. A value of -1 means none has
		/// been saved yet.
		/// </summary>
		protected int m_SelectedMassnahme;
		protected teldarel.data.Risiko m_risiko;

		private TabItems m_tabitems;
		private int cursel;

		public static Forms.RisikoMassnahme Form
		{
			get
			{
				if (m_form == null)
				{
					m_form = new Forms.RisikoMassnahme();
				}
				return m_form;
			}

		}

		public override string heading()
		{
			if (m_risiko != null)
			{
				return m_risiko.bezeichnung();
			}
			else
			{
				return base.heading();
			}
		}
		public override string FullName
		{
			get
			{
				return Text + " " + m_risiko.titel;
			}
		}
		public override NodeID NodeUniqueID
		{
			get
			{
				if (m_risiko == null)
				{
					throw new InvalidOperationException("Risiko not set");
				}
				else
				{
					return new Evdavik.Nodes.NodeID(String.Format("#RISK#\\{0}\\{1}", m_risiko.id, NodeName));
                }
			}
		}

		public RisikoMassnahmeNode()
		{
			m_SelectedMassnahme = -1;
		}
		public override Control control()
		{
			return Form;
		}

		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			m_versicherungen = RI.Versicherungen.Wrap(m_document);
			m_currency = Allg.CURRENCY.Wrap(m_document);
		}
		public override void ToForm()
		{
            base.ToForm();
			// The risk is loaded only when one is assigned, but the document and tab items are
			// always set.
			if (m_risiko != null)
			{
				Form.SetRisiko(m_risiko, m_currency.Content, m_versicherungen.Content);
				// A saved index is restored only if it is zero or more, so a node shown for the
				// first time keeps whatever selection the form makes by itself.
				if (m_SelectedMassnahme >= 0)
				{
					Form.SelectedMassnahme = m_SelectedMassnahme;
				}
			}
			Form.SetDocument(m_document);
			Form.SetTabItems(m_tabitems, cursel);
		}
		public override void FromForm()
		{
            base.FromForm();
			// The selection is saved per node, so returning to this risk reselects the same
			// measure even though the form is shared with other risks.
			m_SelectedMassnahme = Form.SelectedMassnahme;
		}

		teldarel.data.Risiko IRisikoChild.Risiko
		{
			set { m_risiko = value; }
			get { return m_risiko; }
		}

		/// <summary>
		/// Same scheme as in RisikoUeberwachungNode: store the values, and push them at once only
		/// if the form already exists.
		/// </summary>
		void IRisikoChild.SetTabItems(TabItems items, int CurSel)
		{
			m_tabitems = items;
			cursel = CurSel;
			if (m_form != null)
			{
				m_form.SetTabItems(items, CurSel);
			}
		}

	}



	[Evdavik.Infrastructure.Attributes.Node("Risikofelder", "Risikofelder")]
	public class RisikofelderNode : Evdavik.Nodes.FormNode
	{
		private static Risikofelder m_form;

		protected static Risikofelder Form
		{
			get
			{
				if (m_form == null)
				{
					m_form = new Risikofelder();
				}
				return m_form;
			}
			set
			{
				m_form = value;
			}

		}
		public override Control control()
		{
			return Form;
		}
		public override void ToForm()
		{
            base.ToForm();
			// The shared form is told which node it is currently showing.
			Form.Node = this;
		}

		public override Report GetReport(ParagraphCreationArguments args)
		{
			return new Report(new ReportRisikofelder());
		}
	}



    [Evdavik.Infrastructure.Attributes.Node("Risikocheck", "Risikocheck")]
	public class RisikocheckNode : Evdavik.Nodes.FormNode
	{
		/// <summary>
		/// Unlike most nodes here, each check node owns its own form.
		/// </summary>
		protected Risikocheck m_form;
		protected SafeWrap<Risikoinventar> m_ri;

		/// <summary>
		/// A value such as "Markt; Personal" splits at ';' into "Markt" and "Personal" after
		/// trimming. An empty or null value adds nothing to the filter.
		/// </summary>
		[Evdavik.Infrastructure.Attributes.NodeSwitch("Risikofelder ';' getrennt; oder nichts für 'alle'")]
		public string RisikofelderFilter { get; set; }

		public override Control control()
		{
			if (m_form == null)
			{
				m_form = new Risikocheck();
				// The filter is read only when the form is first created, so later changes to
				// RisikofelderFilter do not reach an existing form.
				if (!string.IsNullOrEmpty(RisikofelderFilter))
				{
					string[] fields = RisikofelderFilter.Split(';');
					foreach(string sf in fields)
                    {
						m_form.Filter.Add(sf.Trim());
                    }
				}
			}
			return m_form;
		}

		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			m_ri = RI.Risikoinventar.Wrap(m_document);

		}
		public override void ToForm()
		{
            base.ToForm();
			// This relies on control() having created m_form first.
			m_form.Node = this;
			m_form.Risikoinventar = m_ri.Content;
		}

		public override Report GetReport(ParagraphCreationArguments args)
		{
			return new Report(new ReportRisikoCheck());
		}
	}

	[Evdavik.Infrastructure.Attributes.Node("Buendelmanager", "BuendelManager (Versicherungen)")]
	public class BuendelManagerNode : Evdavik.Nodes.FormNode
	{
		protected static teldarel.MJPlanung.FormBuendel m_form;
		protected norlebex.Risiken.Versicherung.VersicherungsBuendelManager m_bm;
		/// <summary>
		/// Defaults to six mixes and is kept between 1 and 20 by the setter.
		/// </summary>
		private int m_NumAlternatives = 6;


		public BuendelManagerNode()
		{
			m_bm = new norlebex.Risiken.Versicherung.VersicherungsBuendelManager();
		}

		[Evdavik.Infrastructure.Attributes.NodeSwitch("Anzahl Mixe")]
		public int NumAlternatives
		{
			get { return m_NumAlternatives; }
			// The value is clamped, for example 0 becomes 1 and 25 becomes 20.
			set { m_NumAlternatives = Math.Max(1, Math.Min(20, value)); }
		}

		public override Control control()
		{
			// The form is static, so the first node that creates it sets FirstAlternative and
			// DisabledColumns. Later nodes reuse that setup whatever their own NumAlternatives is.
			if (m_form == null)
			{
				m_form = new teldarel.MJPlanung.FormBuendel();
                m_form.FirstAlternative = 0;

                // With more than one alternative, column 1 is disabled.
                if (NumAlternatives > 1)
				{
					m_form.DisabledColumns = new int[] {1};
				}
			}
			return m_form;
		}

        public override void ToForm()
        {
            base.ToForm();
            // The bundle lines are recomputed from the document on every load.
            m_form.SetData(m_bm.Lines(this.m_document));
        }
	}

 

		
	[Evdavik.Infrastructure.Attributes.Node("Relevanzskala", "Relevanzskala")]
	public class RelevanzskalaNode : Evdavik.Nodes.FormNode
	{
		protected static RelevanzSkala m_form;
		protected SafeWrap<Evdavik.Formatting.INumberConvertible<double>> m_currency;
        protected SafeWrap<teldarel.data.RisikoRelevanz> m_relevanz;
        protected SafeWrap<teldarel.data.Jahresabschluesse> m_istJae;

        protected override void OnSetDocument()
		{
			base.OnSetDocument();
			m_currency = Allg.CURRENCY.Wrap(m_document);
            m_relevanz = Risiken.RI.Risikorelevanz.Wrap(m_document);
            m_istJae = teldarel.data.JA.ISTJAHRESABSCHLUESSE.Wrap(m_document);
		}

		public override Control control()
		{
			if (m_form == null)
			{
				m_form = new RelevanzSkala();
			}
			return m_form;
		}

		public override void ToForm()
		{
            base.ToForm();
			// control() is called so the static form exists before it is filled.
			control();
            m_form.SetRelevanz(this.m_relevanz.Content, this.m_currency.Content, GeneralOptions.CurrentInstance, m_document);
		}
    }

	[Evdavik.Infrastructure.Attributes.Node("Relevanzskala4", "Relevanzskala4")]
	public class RelevanzskalaNode4 : Evdavik.Nodes.FormNode
	{
		protected static RelevanzSkala4 m_form;
		protected SafeWrap<Evdavik.Formatting.INumberConvertible<double>> m_currency;
		protected SafeWrap<teldarel.data.RisikoRelevanz> m_relevanz;
		protected SafeWrap<teldarel.data.Jahresabschluesse> m_istJae;

		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			m_currency = Allg.CURRENCY.Wrap(m_document);
			m_relevanz = RI.Risikorelevanz4.Wrap(m_document);
			m_istJae = teldarel.data.JA.ISTJAHRESABSCHLUESSE.Wrap(m_document);
		}

		public override Control control()
		{
			if (m_form == null)
			{
				m_form = new RelevanzSkala4();
			}
			return m_form;
		}

		/// <summary>
		/// Showing this node always throws, so only the form can be created; no data is ever loaded
		/// into it.
		/// </summary>
		public override void ToForm()
		{
			throw new NotSupportedException("Relevanzskala 1..4 is no longer supported");
		}
	}
	
	[Evdavik.Infrastructure.Attributes.Node("RWB", "Risikowertbeitrag")]
	public class RWBNode : Evdavik.Nodes.FormNode
	{
		protected static FormRWB m_form;
		protected SafeWrap<Evdavik.Formatting.INumberConvertible<double>> m_currency;
		protected SafeWrap<teldarel.data.RisikoRelevanz> m_relevanz;

		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			m_currency = Allg.CURRENCY.Wrap(m_document);
			m_relevanz = Risiken.RI.Risikorelevanz.Wrap(m_document);
		}

		public override Control control()
		{
			if (m_form == null)
			{
				m_form = new FormRWB();
			}
			return m_form;
		}

		public override void ToForm()
		{
            base.ToForm();
			// control() makes sure the form exists before SetRelevanz.
			control();
			m_form.SetRelevanz(m_relevanz.Content, m_currency.Content);
		}
	}

	[Evdavik.Infrastructure.Attributes.Node("RKategorie", "Risikokategorie")]
	public class RisikoKategorieNode : RisikoKategorieNodeBase
	{
		protected override Evdavik.Nodes.FormNode CreateNode(teldarel.data.Risiko risk)
		{
			// A new child is created from the template. Risk data is wired only when it implements
			// IRisikoChild; otherwise it is returned unchanged.
			Evdavik.Nodes.FormNode risknode = base.CreateChildNode();
			if (risknode is IRisikoChild)
			{
				Evdavik.Nodes.FormNode formnode = risknode;
				TabItems items = new TabItems();
				System.Collections.Generic.IReadOnlyList<IRisikoChild> childnodes = formnode.FindChild<IRisikoChild>(true);
				// First pass: give every risk child the risk, which also sets their heading and,
				// for the compact node, its text.
				foreach (Object o in childnodes) 
				{
					IRisikoChild tp = (IRisikoChild)o;
					tp.Risiko = risk;
				}
				// Second pass: one tab per child, holding its tab text and an id in the
				// NodeUniqueID format, for example "#RISK#\42\Risikomassnahme".
				foreach (Object o in childnodes) 
				{
					IRisikoChild tp = (IRisikoChild)o;
					items.Add(new TabItem(((Evdavik.Nodes.FormNode)tp).tabtext, "#RISK#\\" + risk.id + "\\" + ((Evdavik.Nodes.FormNode)tp).NodeName));
				}
				// Third pass: every child gets the same list plus its own index, so with three
				// children they get 0, 1 and 2 in FindChild order.
				int i = 0;
				foreach (IRisikoChild tp in childnodes) 
				{
					tp.SetTabItems(items, i++);
				}
				items.TabItemClick += OnTabItemClick;
			}
			return risknode;
		}

		private void OnTabItemClick(TabItem sender)
		{
			// The tab's data is the id built in CreateNode, which GotoNode uses to find the
			// matching child.
			GotoNode(sender.Data);
		}


	}

    [Evdavik.Infrastructure.Attributes.Node("TCR", "Risiko-Kosten-Kalkulator")]
	public class FormTCR : Evdavik.Nodes.FormNode
	{
		protected FormRisikoKostenKalkulator m_form;
		protected SafeWrap<Risiken.RisikoKostenKalkulator> m_rkk;
		protected SafeWrap<teldarel.data.Versicherungen> m_vers;
		protected SafeWrap<Evdavik.Sim.Findings> m_sim;
		protected SafeWrap<Evdavik.Formatting.INumberConvertible<double>> m_currency;

		protected FormRisikoKostenKalkulator Form
		{
			get
			{
				if (m_form == null)
				{
					m_form = new FormRisikoKostenKalkulator();
				}
				return m_form;
			}
		}
		public override Control control()
		{
			return Form;
		}

		protected override void OnSetDocument()
		{
            m_rkk = RI.RisikoKostenKalkulator.Wrap(m_document);
            m_vers = RI.Versicherungen.Wrap(m_document);
			// The simulation findings come straight from the SafeWrap constructor with
			// SimResult.Findings, not from a Wrap helper.
			m_sim = new SafeWrap<Evdavik.Sim.Findings>(m_document, SimResult.Findings);
			m_currency = Allg.CURRENCY.Wrap(m_document);
        }
		
		public override void ToForm()
		{
            base.ToForm();
			Form.SetData(m_rkk.Content, m_sim.Content, m_currency.Content, m_vers.Content) ;
		}
		
	}

	[Evdavik.Infrastructure.Attributes.Node("Risikokatalog", "Risikokatalog (einseitig)")]
	public class RisikokatalogNode : PrintableNode, Evdavik.Render.IRendering
	{
		#region IRendering Members
		/// <summary>
		/// This form belongs to the node instance; ToForm and FromForm expect control() to have
		/// created it.
		/// </summary>
		private FormRisikoInventar form;
		private RDoc data;
		SafeWrap<Risikoinventar> ri;

		public override Control control()
		{
			if (form == null)
			{
				form = new FormRisikoInventar();
			}
			return form;
		}
		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			data = new RDoc(m_document);
			ri = RI.Risikoinventar.Wrap(m_document);
		}
		public override void ToForm()
		{
			// Fills the form from the risk inventory and the document's currency taken from RDoc.
			form.SetData(ri.Content, data.currency);
		}

		public override void FromForm()
		{
			// Edits are written back into the same inventory object.
			form.GetData(ri.Content);
		}
		/// <summary>
		/// Inside this method the parameter ri hides the inventory field. Element 0 is the
		/// RenderRisikoBericht that CreateRenderInfo puts into the paragraph, so the cast holds for
		/// paragraphs built there.
		/// </summary>
		void IRendering.SetData(Paragraph ri)
		{
			object res = ri[0];
			((RenderRisikoBericht) res).SetData(data, null);
		}

		public override Paragraph CreateRenderInfo(bool printing)
		{
			return new Paragraph(new RenderRisikoBericht(), this);
		}
		#endregion
	}



	#region JA Tree

	[Evdavik.Infrastructure.Attributes.Node("JATreeNode", "JA-Übersicht", Category = "Unternehmensprofil")]
	public class JATreeNode : Evdavik.Nodes.FormNode
	{
		FormJahresabschluss form;

		public override void ToForm()
		{
            base.ToForm();
			control();
			// Only the plan statements are shown here, not the actual ones.
			form.Jahre = Document.PlanJahresabschluesse().ItemArray;
		}

		public override Control control()
		{
			if (form == null)
			{
				form = new FormJahresabschluss();
			}
			return form;
		}
	}



	[Evdavik.Infrastructure.Attributes.Node("JATreeEdit", "JA-Editor", Category = "Unternehmensprofil")]
	public class JATreeEdit : Evdavik.Nodes.FormNode
	{
		FormEditJahresabschluss form;

		public override Control control()
		{
			if (form == null)
			{
				form = new FormEditJahresabschluss();
				// The handlers are attached only once, when the form is created.
				form.JADelete += Delete;
				form.JAInsert += Insert;
			}
			return form;
		}

		public override void ToForm()
		{
            base.ToForm();
			control();
			form.Currency = Document.Currency();
			form.Jahre = AlleJahre;
		}
		/// <summary>
		/// The year is searched first among actual statements and then among plan ones. Deleting is
		/// refused if the list would become empty, and may need confirmation depending on the
		/// options. A year found in neither list is ignored and the form is not refreshed.
		/// </summary>
		protected void Delete(Jahresabschluss jahr)
		{
			if (jahr != null)
			{
				Jahresabschluesse ist = Document.IstJahresabschluesse();
				Jahresabschluesse plan = Document.PlanJahresabschluesse();
				if (ist.IndexOf(jahr)>=0)
				{
					if (ist.Length == 1)
					{
						_CentralServices.LocaleConsole(Central.Instance).Prompt("JA.DontDelete");
                        return;
					}
					if (GeneralOptions.CurrentInstance.confirmdelete)
					{
                        if (_CentralServices.LocaleConsole(Central.Instance).Question("JA.ConfirmDelete", Evdavik.ConsoleResult.ok_cancel) != Evdavik.ConsoleResult.ok) { return; }
					}
					ist.Delete(jahr);
				}
				else if (plan.IndexOf(jahr)>=0)
				{
					if (plan.Length == 1)
					{
						_CentralServices.LocaleConsole(Central.Instance).Prompt("JA.DontDelete");
                        return;
					}
					if (GeneralOptions.CurrentInstance.confirmdelete)
					{
                        if (_CentralServices.LocaleConsole(Central.Instance).Question("JA.ConfirmDelete", Evdavik.ConsoleResult.ok_cancel) != Evdavik.ConsoleResult.ok) { return; }
					}
					plan.Delete(jahr);
				}
				else
				{
					return;
				}
				form.Jahre = AlleJahre;
			}
		}

		/// <summary>
		/// The year argument is an index into AlleJahre, with actual statements first. Example with
		/// 3 actual and 2 plan entries: -1 adds an actual year one year before ist[0], 1 adds one
		/// after ist[1], and 3 and 4 add plan years after plan[0] and plan[1]. An index of 5 or
		/// more has no matching plan entry.
		/// </summary>
		protected void Insert(int year)
		{
			Jahresabschluesse ist = Document.IstJahresabschluesse();
			Jahresabschluesse plan = Document.PlanJahresabschluesse();
			if (year < ist.Length)
			{
				Jahresabschluss jahr = ist.CreateJahresabschluss();
				if (year < 0)
				{
					// A negative index goes before the first actual statement, so ist must not be
					// empty here.
					jahr.enddate = ist[0].enddate.AddYears(-1);
				}
				else
				{
					jahr.enddate = ist[year].enddate.AddYears(1);
				}
				ist.Add(jahr);
			}
			else
			{
				Jahresabschluss jahr = plan.CreateJahresabschluss();
				// Subtracting ist.Length turns the combined index into a plan index, for example 4
				// - 3 = 1.
				jahr.enddate = plan[year - ist.Length].enddate.AddYears(1);
				plan.Add(jahr);
			}
			form.Jahre = AlleJahre;
		}
		
		/// <summary>
		/// Actual statements come first, then plan ones. Insert's index arithmetic depends on this
		/// order.
		/// </summary>
		private PropertyProvider[] AlleJahre
		{
			get
			{
				return Document.IstJahresabschluesse().ItemArray.Concat(Document.PlanJahresabschluesse().ItemArray).ToArray();
			}
		}
	}
	#endregion
}
