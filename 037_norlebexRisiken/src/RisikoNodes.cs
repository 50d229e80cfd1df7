/*
 * Tree nodes that show one risk's identification, relevance and assessment pages. Each node keeps
 * the risk given through IRisikoChild and the tab items it received. On ToForm it pushes document,
 * risk, currency and a freshly built relevance service into its form. Three node kinds keep their
 * form in a static field, so every node of that kind shares one form and refills it on each
 * ToForm. Node IDs join the risk id with the node name and throw while no risk is set; RisikoNode
 * also follows the risk's rename and activate events and acts as a drag source.
 */
using System;
using System.Windows.Forms;
using teldarel.data;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseCtrl;
using Evdavik.Distribution;
using Evdavik.Documents;
// using Evdavik.Elements.List;
// using Evdavik.EmbeddedProps;
using Evdavik.Formatting;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Services;
// using Evdavik.Central.BasicApp;
using static Evdavik.Central;

namespace norlebex.Risiken
{
	[HelpAttribute("A8.html")]
	[NodeAttribute("Risiko", "Risikoidentifikation")]
	public class RisikoNode : FormNode, IRisikoChild , DDT.IDragSource, DDT.IDragDropNode
	{
		/// <summary>
		/// Shared by all RisikoNode instances and created lazily by Form, so ToForm must load this
		/// node's risk before the form shows anything.
		/// </summary>
		protected static Forms.RisikoGeneralNeu m_form;
		protected Risiko m_risiko;

		public RisikoNode()
		{
			SetAttribute("IsChildTemplate", true);
			this.tabtext = Central.Instance.Translator()["Risk.Tab.Identifikation"];
		}

		public override NodeID NodeUniqueID
		{
			get
			{
				if (m_risiko == null)
                    throw new System.InvalidOperationException("Risiko not set");

                // For example, risk id 7 and node name "Risiko" give the ID #RISK#\7\Risiko.
                return new NodeID(@"#RISK#\" + m_risiko.id + @"\" + NodeName);
			}

		}

		public static Forms.RisikoGeneralNeu Form
		{
			get 
			{
				return m_form ?? (m_form = new Forms.RisikoGeneralNeu());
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

			Form.SetDocument( m_document );
			Form.Risiko = m_risiko;

			Form.SetTabItem(m_tabItems, m_CurSel);

		}

		/// <summary>The page's fields are bound to the risk: validating them writes what is typed (as focus leaving a field does).</summary>
		public override void FromForm()
		{
			base.FromForm();
			m_form?.ValidateChildren();
		}

		Risiko IRisikoChild.Risiko
		{
			get {return m_risiko;}
			set
			{
				
				// Unhooking the previous risk first keeps its Rename and Activate events from
				// still updating this node. The call to OnRename right after hooking sets the node
				// text to the new title at once.
				if(m_risiko != null)
				{
					m_risiko.Rename -= OnRename;
					m_risiko.Activate -= OnActivatePage;
				}

				m_risiko = value;
				
				if(m_risiko != null)
				{
					m_risiko.Rename += OnRename;
					m_risiko.Activate += OnActivatePage;
					OnRename();
				}
			}
		}

		private void OnRename()
		{
			Text = m_risiko.titel;

			// The parent category node is told as well, so it can update for the new title.
			if (Parent is RisikoKategorieNodeBase)
				(Parent as RisikoKategorieNodeBase).RenameRisk();

		}


		#region Impl IRisikoChild



		void IRisikoChild.SetTabItems(TabItems items, int CurSel)
		{
			m_CurSel = CurSel;
			m_tabItems = items;
			// The tabs are stored so ToForm can apply them when the form is built later. If the
			// shared form already exists, it is updated now.
			if (m_form != null)
				m_form.SetTabItem(items, CurSel);
		}
		private TabItems m_tabItems;
		private int m_CurSel;

		#endregion

		#region IReportable Members
		
		public override Evdavik.Render.Report GetReport( ParagraphCreationArguments args)
		{
			return new Report( new RenderRisikoMappe( m_risiko, new Evdavik.Aggr.RDoc(Document), m_document.Risikoinventar() ) );
		}

		#endregion


		protected void OnActivatePage(int page)
		{
			if (TreeView == null)
				return;

			// Pages 1 to 3 select the matching child node, so page 2 selects Nodes[1]. Any other
			// page, including 0, selects this node itself, and nothing happens while the node is
			// not in a tree.
			if(page > 0 && page <= 3)
				TreeView.SelectedNode = Nodes[page - 1];
			else
				TreeView.SelectedNode = this;
		}


		System.Windows.Forms.IDataObject DDT.IDragSource.CreateDragData()
		{
			DataObject ddobj = new DataObject();
			moveablerisk m_mr = new moveablerisk(m_risiko);
			// The drag data carries the risk twice: as the moveablerisk object under "rn.data" and
			// as its text under "rn.data.xml".
			ddobj.SetData("rn.data",m_mr);
			ddobj.SetData("rn.data.xml",m_mr.text);
			return ddobj;
		}

		void DDT.IDragSource.DeleteSource()
		{
			// Called after a move, removing this node from its parent's children.
			Parent.Nodes.Remove( this );
		}

		#region Impl IDragDropNode

			public DragDropEffects GetAllowedEffects()
			{
				return DragDropEffects.Move;
			}

		#endregion


	}

	[NodeAttribute("RisikoRelevanz","Risiko-Relevanz")]
	public class RisikoRelevanzNode : FormNode, IRisikoChild
	{
		/// <summary>
		/// Unlike the other nodes, this form belongs to the instance and is created only in
		/// control(). ToForm uses it directly, so control() must run first.
		/// </summary>
		private Forms.FormRisikoRelevanz form;
		private Risiko risk;

		protected SafeWrap<INumberConvertible<double>> m_currency;
		protected SafeWrap<RisikoRelevanz> m_relevanz;

		protected override void OnSetDocument()
		{
			base.OnSetDocument ();
			// The wrappers are fetched again whenever the document changes, and ToForm reads their
			// Content each time.
			m_currency = Allg.CURRENCY.Wrap(this.m_document);
			m_relevanz = RI.Risikorelevanz.Wrap(this.m_document);
		}

		public override string heading()
		{
			if(risk != null)
				return risk.bezeichnung();
			else
				return base.heading ();
		}

		public override string FullName
		{
			get {return Text + " " + risk.titel;}
		}

		public override NodeID NodeUniqueID
		{
			get {
				if(risk == null)
					throw new InvalidOperationException("Risiko not set");

				return new NodeID(String.Format(@"#RISK#\{0}\{1}",risk.id,NodeName));
			}
		}

		public Risiko Risiko
		{
			get {return risk;}
			set {risk = value;}
		}

		public override Control control()
		{
			return form ?? (form = new Forms.FormRisikoRelevanz());
		}

		public override void ToForm()
		{
			// A new relevance service is built on every ToForm from the current relevance content,
			// which also serves as the scale.
			var bewertung = new data.RisikoRelevanzService( m_document, m_relevanz.Content, new RisikoRelevanzSkala ( m_relevanz.Content ) , false);

			form.SetRisiko( risk, m_currency.Content, bewertung );
			base.ToForm ();

			form.SetTabItems( m_tabitems, m_cursel );

		}


		private TabItems m_tabitems;
		private int m_cursel;

		void IRisikoChild.SetTabItems(TabItems items, int CurSel)
		{
			m_tabitems = items;
			m_cursel = CurSel;
			if(form != null)
				form.SetTabItems( items, CurSel );
		}

	}

	[HelpAttribute("A8.html")]
	[NodeAttribute("Risikobewertung","Risikobewertung")]
	public class RisikoBewertungNode : FormNode, IRisikoChild
	{
		protected static Forms.RisikoBewertung m_form;
		protected Risiko m_risiko;
		protected SafeWrap<INumberConvertible<double>> m_currency;
		protected SafeWrap<RisikoRelevanz> m_relevanz;


		public RisikoBewertungNode()
		{
			// Simulation options start switched on, while the free risk effect starts off.
			m_MitOptionen = true;
		}



		protected override void OnSetDocument()
		{
			base.OnSetDocument ();

			m_currency = Allg.CURRENCY.Wrap(this.m_document);
			m_relevanz = RI.Risikorelevanz.Wrap(this.m_document);
		}


		public override string heading()
		{
			if(m_risiko != null)
				return m_risiko.bezeichnung();
			else
				return base.heading ();
		}

		public override string FullName
		{
			get {return Text + " " + m_risiko.titel;}
		}

		public override NodeID NodeUniqueID
		{
			get {
				if(m_risiko == null)
					throw new InvalidOperationException("Risiko not set");

				return new NodeID(String.Format(@"#RISK#\{0}\{1}",m_risiko.id,NodeName));
			}
		}


		public static Forms.RisikoBewertung Form
		{
			get 
			{
				return m_form ?? (m_form = new Forms.RisikoBewertung());
			}
		}

		public override Control control()
		{
			return Form;
		}

		Risiko IRisikoChild.Risiko
		{
			get {return m_risiko;}
			set {m_risiko = value;}
		}




		private bool m_MitRisikowirkung;
		private bool m_MitOptionen;
		private TabItems m_tabitems;
		private int m_CurSel;

		/// <summary>
		/// The setter forwards to the shared form only if it already exists. Otherwise ToForm
		/// applies the value when the form is used.
		/// </summary>
		[NodeSwitch("Mit freier Risikowirkung")]
		public bool MitRisikowirkung
		{
			get { return m_MitRisikowirkung; }
			set 
			{ 
				m_MitRisikowirkung = value;
				if (m_form != null)
					Form.MitRisikowirkung = value;
			}
		}

		[NodeSwitch("Mit Simulationsoptionen")]
		public bool MitOptionen
		{
			get { return m_MitOptionen; }
			set 
			{ 
				m_MitOptionen = value;
				if (m_form != null)
					Form.MitOptionen = value;
			}
		}

		void IRisikoChild.SetTabItems(TabItems items, int CurSel)
		{
			m_CurSel = CurSel;
			m_tabitems = items;

			if (m_form != null)
				Form.SetTabItems(items, CurSel);
		}

		public override void ToForm()
		{
			base.ToForm ();

			// Because the form is shared by every node of this kind, the switches are copied over
			// on each ToForm. This keeps another node's settings from lingering.
			if (m_form != null)
            {
                Form.MitRisikowirkung = m_MitRisikowirkung;
                Form.MitOptionen      = m_MitOptionen;
            }

            // The Form getter creates the form here if it does not exist yet.
            Form.OnSetDocument( this.Document );

            var bewertung = new data.RisikoRelevanzService( m_document, m_relevanz.Content, new RisikoRelevanzSkala ( m_relevanz.Content ) , false);

            // This overload also receives the free-effect switch as an argument.
            Form.SetRisiko( m_risiko, m_currency.Content, bewertung, MitRisikowirkung );
            Form.SetTabItems(m_tabitems, m_CurSel);

		}

	}


	[HelpAttribute("A8.html")]
	[NodeAttribute("Risikobewertung4","Risikobewertung4")]
	public class RisikoBewertungNode4 : FormNode, IRisikoChild
	{
		protected static Forms.RisikoBewertung4 m_form;
		protected Risiko m_risiko;
		protected SafeWrap<INumberConvertible<double>> m_currency;
		protected SafeWrap<RisikoRelevanz> m_relevanz;

		protected override void OnSetDocument()
		{
			base.OnSetDocument();

			m_currency = Allg.CURRENCY.Wrap(this.m_document);
			// Reads Risikorelevanz4 instead of Risikorelevanz, so this page uses its own relevance
			// settings.
			m_relevanz = RI.Risikorelevanz4.Wrap(this.m_document);
		}


		public override string heading()
		{
			if(m_risiko != null)
				return m_risiko.bezeichnung();
			else
				return base.heading ();
		}

		public override string FullName
		{
			get {return Text + " " + m_risiko.titel;}
		}

		public override NodeID NodeUniqueID
		{
			get {
				if(m_risiko == null)
					throw new InvalidOperationException("Risiko not set");

				return new NodeID(String.Format(@"#RISK#\{0}\{1}",m_risiko.id,NodeName));
			}
		}


		public static Forms.RisikoBewertung4 Form
		{
			get 
			{
				return m_form ?? (m_form = new Forms.RisikoBewertung4());
			}
		}

		public override Control control()
		{
			return Form;
		}

		Risiko IRisikoChild.Risiko
		{
			get {return m_risiko;}
			set {m_risiko = value;}
		}

		private bool m_MitRisikowirkung;

		[NodeSwitch("Mit freier Risikowirkung")]
		public bool MitRisikowirkung
		{
			get { return m_MitRisikowirkung; }
			set 
			{ 
				m_MitRisikowirkung = value;
				if (m_form != null)
					Form.MitRisikowirkung = value;
			}
		}


		private TabItems m_tabitems;
		private int m_cursel;
		void IRisikoChild.SetTabItems(TabItems items, int CurSel)
		{
			// Tab items may be set only once per node. A second call throws
			// InvalidOperationException.
			if(m_tabitems != null)
				throw new InvalidOperationException();

			m_tabitems = items;
			m_cursel = CurSel;
			if (m_form != null)
				Form.SetTabItems(items, CurSel);
		}

		public override void ToForm()
		{
			base.ToForm ();

			// No null check is needed here: the Form getter creates the shared form if it is
			// missing, and the switch is reapplied for this node.
			Form.MitRisikowirkung = m_MitRisikowirkung;
			Form.SetRisiko( m_risiko, m_currency.Content, new data.RisikoRelevanzService ( m_document, m_relevanz.Content, new RisikoRelevanzSkala ( m_relevanz.Content ), false ) );
			Form.SetTabItems(m_tabitems, m_cursel);

		}

	}


}
