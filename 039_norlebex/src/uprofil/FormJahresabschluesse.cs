/*
 * Navigator nodes for annual accounts. The parent node reads a Jahresabschluesse collection from
 * the document under its member key and creates one child subtree per account. It then keeps those
 * children in step with the collection through its add, delete and move events. Each new subtree
 * gets its account and a running ID pushed into every IJahresabschlussChild inside it. The child
 * JahresabschlussNode follows its account's Rename event to keep its node name. Both node types
 * show a shared form instance.
 */
namespace norlebex.uprofil
{
	using System;

	using Evdavik;
	using Evdavik.BaseCtrl;
	using Evdavik.Render;
	using Evdavik.Aggr;
	using static Evdavik.Central;
	using Evdavik.Nodes;
	using Evdavik.Services;
	//using Evdavik.Toolbars;
	using Evdavik.Infrastructure.Attributes;

	using teldarel.data;
	using teldarel.MJPlanung;
	using Evdavik.Documents;

	using norlebex.uprofil.Forms;

	[Help("U2.html")]
	[Jae("TELDAREL.IstJAe","Ist-Jahre")]
	[Jae("TELDAREL.PlanJAe","Plan-Jahre")]
	[Node("IstJAe","Jahresabschlüsse")]
	public class JahresabschluesseNode :  PrintableNavigatorNode
	{
		/// <summary>
		/// Static and only ever incremented, so the IDs it produces keep rising across all parent
		/// nodes.
		/// </summary>
		protected static int                         m_internalnodecount;
		protected        Jahresabschluesse           m_jae;
		protected        string                       m_memberitem;
		
		[NodeSwitch("Daten-Key des Dokumentes", EnumClass = "JaE")]
		public string MemberItem
		{
			get
			{
				return m_memberitem;
			}
			set
			{
				// Null or empty values are ignored, so the previous key stays in effect.
				if (!String.IsNullOrEmpty(value))
					m_memberitem = value;
			}
		}

		protected void addedjahresabschluss(Jahresabschluss j)
		{
			var t = CreateNode(j);

			Nodes.Add(t);

			TreeView.SelectedNode = t;

			// Buttons are refreshed only when the shared form is currently showing this node's
			// collection.
			if( form.Data == m_jae)
				form.UpdateButtons(Nodes);
		}
		
		public override System.Windows.Forms.Control control()
		{
			return form;
		}

		protected virtual FormNode CreateNode(Jahresabschluss ja)
		{
			var n = CreateChildNode();

			if (n != null)
			{
				// The counter rises once per subtree, so every child in one subtree gets the same
				// ID; the third subtree created gets "3" in all its children.
				m_internalnodecount++;

				foreach (var c in n.FindChild<IJahresabschlussChild>(true))
				{
					c.Jahresabschluss = ja;
					c.JAID            = Convert.ToString(m_internalnodecount);
				}
			}

			return n;
		}
		
		protected void deletedjahresabschluss(Jahresabschluss j)
		{
			var n = findJA(j);

			// An account with no matching child node is treated as an error, not ignored.
			if (n == null)
				throw new ArgumentException("Jahresabschlussnode löschen");

			Nodes.Remove(n);
			if( form.Data == m_jae)
				form.UpdateButtons(Nodes);
		}
		
		protected JahresabschlussNode findJA(Jahresabschluss j)
		{
			foreach (JahresabschlussNode n in Nodes)
			{
				if (n.Jahresabschluss == j)
				{
					return n;
				}
			}

			return null;
		}
		
		protected void movedjahresabschluss(Jahresabschluss j, int newindex)
		{
			JahresabschlussNode t = findJA(j);

			if (t == null)
				throw new ArgumentException("Jahresabschlussnode verschieben");

			// The selection is saved before the remove and insert and restored afterwards, so
			// moving a node leaves the user's selection where it was.
			var a = TreeView.SelectedNode;

			Nodes.Remove(t);
			Nodes.Insert(newindex, t);

			TreeView.SelectedNode = a;

			if( form.Data == m_jae)
				form.UpdateButtons(Nodes);
		}

		protected override void OnSetDocument()
		{
			int                                        i;
			FormNode                                   r;

			base.OnSetDocument();

			// Handlers on the previous collection are removed before the new one is read, so an
			// old collection no longer drives this node.
			if (m_jae != null)
			{
				m_jae.MoveJahresabschluss   -= movedjahresabschluss;
				m_jae.AddJahresabschluss    -= addedjahresabschluss;
				m_jae.DeleteJahresabschluss -= deletedjahresabschluss;
			}

			// The content can be null; then no children are added and no handlers are attached.
			m_jae	= new SafeWrap<Jahresabschluesse>(m_document,m_memberitem).Content;

			if (m_jae != null)
			{
				for (i = 0; i < m_jae.Length; i++)
				{
					r = CreateNode(m_jae[i]);

					// Children for which CreateNode returned null are skipped.
					if (r != null)
					{
						Nodes.Add(r);
					}
				}

				m_jae.MoveJahresabschluss	+= movedjahresabschluss;
				m_jae.AddJahresabschluss	+= addedjahresabschluss;
				m_jae.DeleteJahresabschluss	+= deletedjahresabschluss;
			}
		}

		/// <summary>
		/// Every JahresabschluesseNode shares this single form instance, which is why the handlers
		/// check form.Data before updating buttons.
		/// </summary>
		protected FormJahresabschluesse form => FormJahresabschluesse.GetInstance;

		public override void ToForm()
		{
			form.UpdateButtons(Nodes);
			form.Data = m_jae;
			form.NeuText = Central.Instance.Translator()["JA.Ist.Neu"];
		}
	}

//---------------------------------------------------------------------------

	[Help("U3.html")]
	[Node("IstJA","Ist-Jahresabschluss")]
	public class JahresabschlussNode : PrintableNavigatorNode, IJahresabschlussChild
	{
		protected Jahresabschluss                   m_ja;

		public override string FullName
		{
			get
			{
				return "Jahresabschluss " + Jahresabschluss.jahrgang;
			}
		}

		public Jahresabschluss Jahresabschluss
		{
			get
			{
				return m_ja;
			}
			set
			{
				// The Rename subscription moves from the old account to the new one, and the
				// direct call below sets the node name at once instead of waiting for a rename.
				if (m_ja != null)
				{
					m_ja.Rename -= RenameJahresabschluss;
				}

				m_ja = value;

				if (m_ja != null)
				{
					m_ja.Rename += RenameJahresabschluss;
				}

				RenameJahresabschluss(value);
			}
		}
		
		public string JAID
		{
			get;
			set;
		}

		public override NodeID NodeUniqueID
		{
			get
			{
				// The C# literal "\\\\" yields two backslashes, so JAID "3" and node name "X" give
				// "#JA#\\3\\X".
				return new NodeID("#JA#\\\\" + JAID + "\\\\" + NodeName);
			}
		}

		public JahresabschlussNode() : base()
		{
			SetAttribute("IsChildTemplate",true);
		}

		protected NaviJahresabschluss form => NaviJahresabschluss.GetInstance;

		public override System.Windows.Forms.Control control()
		{
			return form;
		}

		public override string heading()
		{
			var t = Central.Instance.Translator();

			return t["JA.Ist.Heading"] + " " + m_ja.jahrgang;
		}

		private void RenameJahresabschluss(Jahresabschluss j)
		{
			// Renames only when the event's account is the one this node holds.
			if (j == m_ja)
				Rename(j.jahrgang.ToString());
		}

		public override void ToForm()
		{
			base.ToForm();
			form.Jahresabschluss = m_ja;
		}
	}
}
