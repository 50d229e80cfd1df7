/*
 * Tree nodes that mirror a risk inventory, either grouped by risk category or as one flat list. A
 * catalog node builds one child per catalog category, and each category node lists the risks whose
 * category matches its own sign. Category and flat nodes subscribe to the inventory's insert and
 * delete events and update their children there. Drag-and-drop handlers only change the inventory;
 * in this code, children are added only by the event handlers, OnSetDocument or the category
 * setter. After a bulk change, the catalog node discards all category nodes and rebuilds them.
 */
namespace norlebex.Risiken
{
	using DDT;
	using Evdavik;
	using Evdavik.Algebra;
	using Evdavik.Destiny;
	using Evdavik.Documents;
	using Evdavik.Infrastructure;
	using Evdavik.Infrastructure.Attributes;
	using Evdavik.Nodes;
	using Evdavik.Services;
	// using Evdavik.Summary.Data;
	// using Evdavik.TreeNodes;
	using System;

	/// <summary>
	/// CreateNode returns null here, so this class builds no risk children unless a subclass
	/// overrides CreateNode.
	/// </summary>
	public class RisikoKategorieNodeBase : Evdavik.Nodes.PrintableParentNode, DDT.IDropTarget, DDT.IDragDropNode, IRisikoKategorieChild
	{
		private teldarel.data.Risikokategorie rk;

		private FormRisikoKategorie m_form;
		/// <summary>
		/// The form is created on first use. If a category is already attached, its buttons are
		/// filled from the current children.
		/// </summary>
		protected FormRisikoKategorie form
		{
			get
			{
				if (this.m_form == null)
				{
					this.m_form = new FormRisikoKategorie();
					if (rk != null)
					{
						form.UpdateButtons(this.Nodes);
					}
				}
				return this.m_form;
			}
		}

		private Evdavik.Documents.FastWrap<teldarel.data.Risikoinventar> m_inventar;

		public RisikoKategorieNodeBase() : base()
		{
			this.SetAttribute("IsChildTemplate", true);
		}

		/// <summary>
		/// Subscribes to the inventory's insert and delete events. It fills the children only when
		/// the category is already attached; otherwise the RisikoKategorie setter fills them later.
		/// </summary>
		protected override void OnSetDocument()
		{
			base.OnSetDocument();

			m_inventar = RI.Risikoinventar.Wrap(m_document);
			if (m_inventar.Content != null)
			{
				m_inventar.Content.RiskInsert += InsertRisk;
				m_inventar.Content.RiskDelete += DeleteRisk;
			}

			if (rk != null && m_inventar.Content != null)
			{
				foreach (var risk in m_inventar.Content.RiskByKategorie(rk.sign))
				{
					var node = this.CreateNode(risk);
					if (node != null)
					{
						this.Nodes.Add(node);
					}
				}
			}
		}

		public teldarel.data.Risikokategorie RisikoKategorie
		{
			get
			{
				return this.rk;
			}
			// Moves the Activate subscription from the old category to the new one and replaces
			// all children. The buttons are refreshed only if the form already exists.
			set
			{
				if (rk != null)
				{
					rk.Activate -= OnSelfActivate;
				}

				this.Nodes.Clear();

				this.rk = value;

				if (rk != null)
				{
					rk.Activate += OnSelfActivate;
					if (m_inventar.Content != null)
					{
						foreach (var risk in m_inventar.Content.RiskByKategorie(rk.sign))
						{
							var node = this.CreateNode(risk);
							if (node != null)
							{
								this.Nodes.Add(node);
							}
						}

						m_form?.UpdateButtons(this.Nodes);
					}
				}
			}
		}

		public override Evdavik.Nodes.NodeID NodeUniqueID
		{
			get
			{
				if (this.rk == null)
				{
					throw new System.InvalidOperationException("No Kategory attached");
				}
				// For example, sign "A1" and node name "X" give the ID #RKAT#\A1\X.
				return new Evdavik.Nodes.NodeID(string.Format(@"#RKAT#\{0}\{1}", rk.sign, this.NodeName));
			}
		}

		protected void OnSelfActivate()
		{
			if (this.TreeView != null)
			{
				this.TreeView.SelectedNode = this;
			}
		}

		public override System.Windows.Forms.Control control()
		{
			return form;
		}

		public override void ToForm()
		{
			base.ToForm();
			form.Kategorie = this.rk;
			form.Inventar = m_inventar.Content;
		}

		public void InsertRisk(teldarel.data.Risiko risk, teldarel.data.Risiko childbefore)
		{
			// Each category node receives every inserted risk, so this case-insensitive match on
			// the category sign decides which node shows it.
			if (string.Equals(risk.cat, rk.sign, System.StringComparison.OrdinalIgnoreCase))
			{
				var node = this.CreateNode(risk);
				if (node != null)
				{
					// The new node goes before the child holding childbefore. If childbefore is
					// null or not found, it goes at the end.
					int pos = this.Nodes.Count;
					if (childbefore != null)
					{
						for (int i = 0; i < this.Nodes.Count; i++)
						{
							if ((this.Nodes[i] as IRisikoChild).Risiko == childbefore)
							{
								pos = i;
								break;
							}
						}
					}
					// The risk node takes its category node's icon.
					node.ImageIndex = this.ImageIndex;
					node.SelectedImageIndex = this.SelectedImageIndex;
					this.Nodes.Insert(pos, node);

					form.UpdateButtons(this.Nodes);
				}
			}
		}

		public void DeleteRisk(teldarel.data.Risiko risk)
		{

			System.Windows.Forms.TreeNode remove = null;
			// There is no break, so when several children hold the same risk, the last one is
			// removed.
			foreach (System.Windows.Forms.TreeNode n in this.Nodes)
			{
				var child = n as IRisikoChild;
				if (child != null && child.Risiko == risk)
				{
					remove = n;
				}
			}

			if (remove != null)
			{
				this.Nodes.Remove(remove);

				form.UpdateButtons(this.Nodes);
				form.PerformLayout();
			}
		}

		public void RenameRisk()
		{
			form.UpdateButtons(this.Nodes);
		}

		/// <summary>
		/// A copy is cloned, moved to this category and given a new ID from the inventory. A move
		/// from another category keeps the same object but reassigns its category. A move within
		/// the same category returns the risk unchanged.
		/// </summary>
		protected teldarel.data.Risiko DropRisk(DDT.DropData drop)
		{
			var risk = (drop.element as moveablerisk).risk;
			if (drop.dragdropeffect == System.Windows.Forms.DragDropEffects.Copy)
			{
				risk = risk.Clone() as teldarel.data.Risiko;
				risk.catnr = string.Empty;
				risk.catnr = rk.sign;
				risk.id = m_inventar.Content.GenerateID();
			}
			else if (risk.cat != rk.sign)
			{
				risk.catnr = string.Empty;
				risk.catnr = rk.sign;
			}
			return risk;
		}

		void DDT.IDropTarget.ParentInsertChildBefore(DDT.DropData drop)
		{
			// The risk goes into the inventory right before the risk of the child it was dropped
			// on.
			m_inventar.Content.InsertBefore(
				DropRisk(drop),
				(drop.oldchild as IRisikoChild).Risiko,
				ref drop.SourceDeleted);
		}

		void DDT.IDropTarget.ParentInsertChildAfter(DDT.DropData drop)
		{
			int i = this.Nodes.IndexOf(drop.oldchild as System.Windows.Forms.TreeNode);
			// The drop lands before the next sibling's risk. For example, a drop after child 2 of
			// 5 goes before child 3. A drop after the last child passes null, which means the end.
			teldarel.data.Risiko nextRisk = i < this.Nodes.Count - 1 ? (this.Nodes[i + 1] as IRisikoChild).Risiko : null;
			m_inventar.Content.InsertBefore(DropRisk(drop), nextRisk, ref drop.SourceDeleted);
		}

		void DDT.IDropTarget.DropInside(DDT.DropData drop)
		{
			var risk = DropRisk(drop);
			m_inventar.Content.add(ref risk, ref drop.SourceDeleted);
		}

		DDT.IDragData DDT.IDropTarget.FromDragData(System.Windows.Forms.IDataObject data)
		{
			// A live object in the "rn.data" format is used directly; otherwise the risk is
			// rebuilt from its XML text.
			object o = data.GetData("rn.data");
			if (o is moveablerisk)
			{
				return o as DDT.IDragData;
			}
			return new moveablerisk(data.GetData("rn.data.xml") as string);
		}

		bool DDT.IDropTarget.CanDrop(System.Windows.Forms.IDataObject data)
		{
			// Only data offering the "rn.data" format is accepted.
			return System.Array.IndexOf<string>(data.GetFormats(), "rn.data") >= 0;
		}

		protected virtual Evdavik.Nodes.FormNode CreateNode(teldarel.data.Risiko risk) { return null; }
	}

	[NodeAttribute("RKatalogKategorie", "Risikokatalog mit Kategorien")]
	public class RisikoKatalogNode : Evdavik.Nodes.PrintableNavigatorNode
	{
		private teldarel.data.Risikoinventar m_inventar;
		/// <summary>
		/// Unsubscribing from the old inventory before taking the new one keeps a repeated document
		/// change from attaching the handler twice.
		/// </summary>
		protected override void OnSetDocument()
		{
			if (m_inventar != null) m_inventar.RiskBulkOperation -= this.M_inventar_RiskBulkOperation;
			base.OnSetDocument();
			if ((m_inventar = m_document.Risikoinventar()) != null) m_inventar.RiskBulkOperation += this.M_inventar_RiskBulkOperation;
			this.Rebuild();
		}

		/// <summary>
		/// After a bulk change, all category nodes are thrown away and rebuilt from the catalog.
		/// The nodes thrown away leave the inventory's insert and delete events first.
		/// </summary>
		private void M_inventar_RiskBulkOperation()
		{
			// The old category nodes are detached from the inventory's insert and delete events
			// before they are cleared, so they stop receiving risk changes.
			foreach (System.Windows.Forms.TreeNode n in this.Nodes)
			{
				var kat = n as RisikoKategorieNodeBase;
				if (kat != null)
				{
					m_inventar.RiskInsert -= kat.InsertRisk;
					m_inventar.RiskDelete -= kat.DeleteRisk;
				}
			}
			this.Nodes.Clear();
			this.Rebuild();
		}

		protected void Rebuild()
		{
			// The category list comes from the central catalog, not from the document. A missing
			// catalog gives no children.
			var katalog = Evdavik.Central.Instance.Catalog().RisikoKategorien()?.katalog;
			if (katalog != null)
			{
				foreach (var kat in katalog)
				{
					if (kat != null)
					{
						var node = CreateNode(kat);
						if (node != null)
						{
							this.SetImage(node, kat.image);
							node.Text = kat.bezeichnung;
							lock (this.Nodes)
							{
								this.Nodes.Add(node);
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Sets the same image key on the node and, recursively, on all its descendants.
		/// </summary>
		protected void SetImage(System.Windows.Forms.TreeNode t, string image)
		{
			t.ImageKey = image;
			t.SelectedImageKey = image;
			foreach (System.Windows.Forms.TreeNode tn in t.Nodes)
			{
				this.SetImage(tn, image);
			}
		}

		protected Evdavik.Nodes.FormNode CreateNode(teldarel.data.Risikokategorie rk)
		{
			// Each child is made from the child template. It receives the category only if it
			// implements IRisikoKategorieChild.
			var node = this.CreateChildNode();
			var kat = node as IRisikoKategorieChild;
			if (kat != null)
			{
				kat.RisikoKategorie = rk;
			}
			return node;
		}
	}

	/// <summary>
	/// Shows every risk of the inventory as a flat list of children, with no category filter.
	/// </summary>
	[NodeAttribute("RisikoKatalogCompact", "Risikokatalog ohne Kategorien")]
	public class RisikoKatalogNodeCompact : Evdavik.Nodes.PrintableParentNode, DDT.IDropTarget, DDT.IDragDropNode
	{
		private FormRisikoKategorie m_form;
		protected FormRisikoKategorie form
		{
			get
			{
				return this.m_form ?? (this.m_form = new FormRisikoKategorie());
			}
		}

		private Evdavik.Documents.FastWrap<teldarel.data.Risikoinventar> m_inventar;

		public RisikoKatalogNodeCompact() : base()
		{
		}

		protected override void OnSetDocument()
		{
			// Unlike the category node, there is no category here, so all risks are loaded as soon
			// as the inventory exists.
			base.OnSetDocument();

			m_inventar = RI.Risikoinventar.Wrap(m_document);

			if (m_inventar.Content != null)
			{
				m_inventar.Content.RiskInsert += InsertRisk;
				m_inventar.Content.RiskDelete += DeleteRisk;
				foreach (var risk in m_inventar.Content.Risiken)
				{
					var node = this.CreateNode(risk);
					if (node != null)
					{
						this.Nodes.Add(node);
					}
				}
			}
		}

		protected void OnSelfActivate()
		{
			if (this.TreeView != null)
			{
				this.TreeView.SelectedNode = this;
			}
		}

		public override System.Windows.Forms.Control control()
		{
			return form;
		}

		public override void ToForm()
		{
			base.ToForm();
			form.Inventar = m_inventar.Content;
		}

		/// <summary>
		/// Every inserted risk is shown, whatever its category. The position rule matches the
		/// category node's: before childbefore, or at the end.
		/// </summary>
		public void InsertRisk(teldarel.data.Risiko risk, teldarel.data.Risiko childbefore)
		{
			var node = this.CreateNode(risk);
			if (node != null)
			{
				int pos = this.Nodes.Count;
				if (childbefore != null)
				{
					for (int i = 0; i < this.Nodes.Count; i++)
					{
						if ((this.Nodes[i] as IRisikoChild).Risiko == childbefore)
						{
							pos = i;
							break;
						}
					}
				}
				node.ImageIndex = this.ImageIndex;
				node.SelectedImageIndex = this.SelectedImageIndex;
				this.Nodes.Insert(pos, node);

				form.UpdateButtons(this.Nodes);
			}
		}

		public void DeleteRisk(teldarel.data.Risiko risk)
		{
			System.Windows.Forms.TreeNode remove = null;
			foreach (System.Windows.Forms.TreeNode n in this.Nodes)
			{
				var child = n as IRisikoChild;
				if (child != null && child.Risiko == risk)
				{
					remove = n;
					// Only the first child holding the risk is removed.
					break;
				}
			}

			if (remove != null)
			{
				this.Nodes.Remove(remove);

				form.UpdateButtons(this.Nodes);
				form.PerformLayout();
			}
		}

		/// <summary>
		/// A copy gets only a new ID and keeps its original category; a move returns the dragged
		/// risk unchanged.
		/// </summary>
		protected teldarel.data.Risiko DropRisk(DDT.DropData drop)
		{
			var risk = (drop.element as moveablerisk).risk;
			if (drop.dragdropeffect == System.Windows.Forms.DragDropEffects.Copy)
			{
				risk = risk.Clone() as teldarel.data.Risiko;

				risk.id = m_inventar.Content.GenerateID();
			}
			return risk;
		}

		void DDT.IDropTarget.ParentInsertChildBefore(DDT.DropData drop)
		{
			m_inventar.Content.InsertBefore(
				DropRisk(drop),
				(drop.oldchild as IRisikoChild).Risiko,
				ref drop.SourceDeleted);
		}

		void DDT.IDropTarget.ParentInsertChildAfter(DDT.DropData drop)
		{
			int i = this.Nodes.IndexOf(drop.oldchild as System.Windows.Forms.TreeNode);
			teldarel.data.Risiko nextRisk = i < this.Nodes.Count - 1 ? (this.Nodes[i + 1] as IRisikoChild).Risiko : null;
			m_inventar.Content.InsertBefore(DropRisk(drop), nextRisk, ref drop.SourceDeleted);
		}

		void DDT.IDropTarget.DropInside(DDT.DropData drop)
		{
			var risk = DropRisk(drop);
			m_inventar.Content.add(ref risk, ref drop.SourceDeleted);
		}

		DDT.IDragData DDT.IDropTarget.FromDragData(System.Windows.Forms.IDataObject data)
		{
			object o = data.GetData("rn.data");
			if (o is moveablerisk)
			{
				return o as DDT.IDragData;
			}
			return new moveablerisk(data.GetData("rn.data.xml") as string);
		}

		bool DDT.IDropTarget.CanDrop(System.Windows.Forms.IDataObject data)
		{
			return System.Array.IndexOf<string>(data.GetFormats(), "rn.data") >= 0;
		}

		/// <summary>
		/// The risk is attached only if the template child implements IRisikoChild; otherwise the
		/// node is returned without a risk.
		/// </summary>
		protected virtual Evdavik.Nodes.FormNode CreateNode(teldarel.data.Risiko risk)
		{
			var node = this.CreateChildNode();
			var ri = node as IRisikoChild;
			if (ri != null)
			{
				ri.Risiko = risk;
			}
			return node;
		}
	}
}
