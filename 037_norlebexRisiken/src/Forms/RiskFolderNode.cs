/*
 * Tree node for one risk folder, tying a RiskFolder, the risk inventory and a FormKategoryRoot
 * form together. SetData builds the child nodes, subfolders first and then risks. It then follows
 * the folder's Inserted, Removed and Renamed events and the inventory's RiskDelete to keep those
 * nodes in step. Edits made through the form or by dragging change only the RiskFolder model, and
 * the event handlers update the nodes. The root node loads the stored root folder from the
 * document and appends the IDs reported as unassigned.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using DDT;
using IDropTarget = DDT.IDropTarget; // not System.Windows.Forms.IDropTarget
// using norlebex.Analysen;
using teldarel.data;
using Evdavik;
using static Evdavik.Central;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Services;

namespace norlebex.Risiken.Forms
{
	[NodeAttribute("RiskFolder", "Risikogruppe")]
	public class RiskFolderNode : PrintableNavigatorNode, IDropTarget, IDragDropNode, IDragSource
	{
		/// <summary>
		/// One instance is shared by the whole tree; CreateFolderNode passes it to every child
		/// folder node.
		/// </summary>
		private RiskFolderNodeData m_rfnd = null;
		private RiskFolder m_folder = null;

		/// <summary>
		/// The parameterless constructor makes a root node. Only a root loads data in OnSetDocument
		/// and appends unassigned risks.
		/// </summary>
		private bool m_isroot = false;

		public RiskFolderNode()
		{
			m_isroot = true;
		}
		public RiskFolderNode(bool IsRoot)
		{
			m_isroot = IsRoot;
		}

		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			if (m_isroot)
			{
				// Child folder nodes never reach this; they get their data from their parent
				// through SetData.
				RiskFolderNodeData rf = new RiskFolderNodeData(m_document["NORLEBEX.RISKFOLDER"] as RiskRootFolder, this,m_document.Risikoinventar()); 
				SetData(rf, rf.root.root);
				// A bulk insert (generated or imported risks) raises no RiskInsert: the tree is rebuilt as on opening.
				rf.inventar.RiskBulkOperation += () => SetData(new RiskFolderNodeData(rf.root, this, rf.inventar), rf.root.root);
			}
		}
		/// <summary>
		/// Valid only after SetData has run, because m_rfnd is null before that.
		/// </summary>
		public RiskRootFolder Root
		{
			get { return m_rfnd.root; }
		}
		public RiskFolder Folder
		{
			get { return m_folder; }
		}
		public void SetData(RiskFolderNodeData rfnd, RiskFolder folder)
		{
			// Detaches this node's and its subtree's RiskDelete handlers before the nodes are
			// cleared, so discarded nodes stop reacting to deletes.
			if (m_rfnd != null) DetachInventar();
			if (m_folder != null)
			{
				m_folder.Removed -= FolderRemovedItem;
				m_folder.Inserted -= FolderInsertedItem;
				if (!m_isroot)
					m_folder.Renamed -= FolderRenamed;
			}

			m_rfnd = rfnd;
			m_folder = folder;

			// Old children lose their RemoveMe link, so cleared nodes can no longer change this
			// folder.
			foreach (FormNode fn in Nodes) fn.RemoveMe -= OnRemoveChild;
			Nodes.Clear();
			foreach (RiskFolder rf in m_folder.Folder)
			{
				CreateFolderNode(Nodes.Count, rf);
			}

			// Risiken returns a new array, so removing inside the loop does not disturb the
			// iteration. IDs already in rfnd.assigned are removed from this folder instead of
			// getting a node. The others get a node and are passed to SetUsed. Subfolders are
			// built first.
			foreach (string str in m_folder.Risiken)
			{
				if (rfnd.assigned.Contains(str))
					m_folder.RemoveRisiko(str);
				else
				{
					CreateRisikoNode(Nodes.Count, str);
					rfnd.SetUsed(str);
				}
			}
			UpdateButtons();

			// The events are subscribed only after the build, so the build itself causes no
			// FolderInsertedItem calls. The root's AddRisiko calls below do cause them, and that
			// creates their nodes.
			if (m_folder != null)
			{
				m_folder.Removed += FolderRemovedItem;
				m_folder.Inserted += FolderInsertedItem;
				if (!m_isroot)
				{
					Text = folder.label;
					m_folder.Renamed += FolderRenamed;
				}
			}

			if(m_isroot)
			{
				// Only IDs the inventory still resolves are appended.
				foreach(var s in rfnd.unassigned)
				{
					if (rfnd.inventar.RiskByID(s) != null)
						m_folder.AddRisiko(m_folder.Risiken.Length, s);
				}
			}

			// Removed again at the start of the next SetData call, together with the subtree.
			m_rfnd.inventar.RiskDelete += DeleteRisk;
		}

		/// <summary>
		/// Recurses into child folder nodes, mirroring the subscription each child made in its own
		/// SetData.
		/// </summary>
		private void DetachInventar()
		{
			m_rfnd.inventar.RiskDelete -= DeleteRisk;
			foreach (TreeNode tn in Nodes)
			{
				RiskFolderNode rfn = tn as RiskFolderNode;
				if (rfn != null) rfn.DetachInventar();
			}
		}

		/// <summary>
		/// Searches only direct children, since subfolder nodes hold their own subscription. The
		/// first node whose risk is the deleted object, compared by reference, is removed.
		/// </summary>
		public void DeleteRisk(teldarel.data.Risiko risk)
		{
			TreeNode todelete = null;
			foreach(TreeNode tn in Nodes)
			{
				IRisikoChild rc = tn as IRisikoChild;
				if (rc != null && rc.Risiko == risk)
				{
					todelete = tn;
					break;
				}
			}
			if(todelete != null)
			{
				Nodes.Remove(todelete);
				m_form.UpdateButtons(Nodes);
				m_form.PerformLayout();
			}
		}
		private void CreateRisikoNode(int index, string id)
		{
			teldarel.data.Risiko r = m_rfnd.inventar.RiskByID(id);
			// An ID the inventory cannot resolve gets no node.
			if (r == null) return;
			FormNode fn = CreateNode(r);
			fn.RemoveMe += OnRemoveChild;
			Nodes.Insert(index, fn);
		}
		private void CreateFolderNode(int index, RiskFolder rf)
		{
			// Created as a non-root node, so it neither loads the root folder nor appends
			// unassigned risks, and it shares m_rfnd with this node.
			RiskFolderNode rfn = new RiskFolderNode(false);
			rfn.Document = m_document;
			rfn.SetData(m_rfnd, rf);
			rfn.RemoveMe += OnRemoveChild;
			Nodes.Insert(index, rfn);
		}

		/// <summary>
		/// Turns a child's removal request into a model change. The folder's Removed event then
		/// drops the node through FolderRemovedItem.
		/// </summary>
		private void OnRemoveChild(FormNode sender, bool delete)
		{
			IRisikoChild rc = sender as IRisikoChild;
			if (rc != null)
			{
				for (int i = 0; i < m_folder.Risiken.Length; ++i)
				{
					if (m_folder.Risiken[i] == rc.Risiko.id)
					{
						m_folder.RemoveRisiko(rc.Risiko.id);
						break;
					}
				}
				return;
			}
			RiskFolderNode rfn = sender as RiskFolderNode;
			if (rfn == null) return;
			m_folder.RemoveFolder(rfn.Folder);
		}


		private void FolderRenamed(RiskFolder sender)
		{
			Text = sender.label;
		}
		/// <summary>
		/// Risk nodes follow all folder nodes, so a risk's node index is its position in Risiken
		/// plus the folder count. With 2 subfolders, the risk at position 1 goes to node index 3.
		/// Folder nodes use their position in Folder as is.
		/// </summary>
		private void FolderInsertedItem(RiskFolder sender, object item)
		{
			if (item is String)
			{
				string[] risiken = sender.Risiken; // sonst ruft er jedesmal "new string[] auf"
				int index = Array.IndexOf(risiken, item); //immer letztes. Reihenfolge egal
				index += sender.Folder.Length;
				CreateRisikoNode(index, item as string);
			}
			if(item is RiskFolder)
			{
				RiskFolder[] f = sender.Folder;
				int index = Array.IndexOf(f, item); //immer letztes, reihenfolge egal
				CreateFolderNode(index, item as RiskFolder);
			}
			UpdateButtons();
		}
		/// <summary>
		/// Risks are matched by ID and folders by reference, and only the first match is removed.
		/// </summary>
		private void FolderRemovedItem(RiskFolder sender, object item)
		{
			string str = item as string;
			if (str != null)
			{
				for (int i = 0; i < Nodes.Count; ++i)
				{
					IRisikoChild risiko = Nodes[i] as IRisikoChild;
					if (risiko != null)
					{
						if (risiko.Risiko.id == str)
						{
							Nodes.RemoveAt(i);
							UpdateButtons();
							return;
						}
					}
				}
			}
			else
			{
				RiskFolder rf = item as RiskFolder;
				if (rf == null) return;
				for (int i = 0; i < Nodes.Count; ++i)
				{
					RiskFolderNode folder = Nodes[i] as RiskFolderNode;
					if (folder != null)
					{
						if(folder.Folder == rf)
						{
							Nodes.RemoveAt(i);
							UpdateButtons();
							return;
						}
					}
				}
			}
		}

		/// <summary>
		/// The ID is drawn from the shared counter of the root. Adding the folder creates its node
		/// through FolderInsertedItem.
		/// </summary>
		protected void OnFolderCreate(object sender, EventArgs e)
		{
			RiskFolder rf = new RiskFolder();
			rf.label = "unbenannt";
			rf.id = Root.GenerateID();
			
			m_folder.AddFolder(rf);
		}
		/// <summary>
		/// r is passed by ref, so its ID is read only after add returns.
		/// </summary>
		protected void OnRisikoCreate(object sender, EventArgs e)
		{
			teldarel.data.Risiko r = new teldarel.data.Risiko();
			r.titel = "unbenannt";
			m_rfnd.inventar.add(ref r);
			m_folder.AddRisiko(r.id);
			
		}
		protected void OnFolderDelete(RiskFolder kat, RiskFolderNode node)
		{
			m_folder.RemoveFolder(kat);
		}

		/// <summary>
		/// Created on the first call of control(), where the handlers are wired once.
		/// </summary>
		private FormKategoryRoot m_form = null;
		public override Control control()
		{
			if (m_form == null)
			{
				m_form = new FormKategoryRoot(m_isroot);
				m_form.EditControl.NewRisiko.Click += OnRisikoCreate;
				m_form.EditControl.NewFolder.Click += OnFolderCreate;
				m_form.EditControl.BoxName.TextChanged += OnNameChanged;

				m_form.DeleteFolder += m_form_DeleteFolder;
				m_form.DeleteRisiko += m_form_DeleteRisiko;
				UpdateButtons();
			}
			return m_form;
		}

		private void m_form_DeleteRisiko(object sender, teldarel.data.Risiko risiko)
		{
			m_rfnd.inventar.Delete(risiko);
		}

		/// <summary>
		/// Deletes the risks of the folder and of all its subfolders from the inventory before
		/// dropping the folder.
		/// </summary>
		private void m_form_DeleteFolder(FormKategoryRoot sender,RiskFolder folder)
		{
			foreach(string s in folder.AlleRisiken)
			{
				m_rfnd.inventar.Delete(m_rfnd.inventar.RiskByID(s));
			}
			// Removing the folder raises Removed, which drops its node.
			Folder.RemoveFolder(folder);
		}

		/// <summary>
		/// Expects control() to have created m_form already.
		/// </summary>
		public override void ToForm()
		{
			base.ToForm();
			if (m_form.EditControl != null)
			{
				m_form.EditControl.BoxName.Text = Folder.label;
			}
		}
		public override void FromForm()
		{
			base.FromForm();
			if (m_form.EditControl != null)
			{
				Folder.label = m_form.EditControl.BoxName.Text;
			}
		}

		/// <summary>
		/// Updates the label on every keystroke. For non-root nodes, Renamed then sets Text through
		/// FolderRenamed.
		/// </summary>
		protected void OnNameChanged(object sender, EventArgs e)
		{
			if (m_form.EditControl != null)
			{
				Folder.label = m_form.EditControl.BoxName.Text;
			}
		}

		
		/// <summary>
		/// Exposes the base CreateChildNode so that CreateNode can ask the root node for a fresh
		/// risk node.
		/// </summary>
		protected internal new FormNode CreateRiskNode()
		{
			return base.CreateChildNode();
		}

		protected FormNode CreateNode(teldarel.data.Risiko risk)
		{
			// Risk nodes are always created by the root node in m_rfnd, not by this node.
			FormNode fn = m_rfnd.rootnode.CreateRiskNode(); ;
			// the risk's pages below the risk node get the risk too
			foreach (IRisikoChild rc in fn.FindChild<IRisikoChild>(true))
			{
				rc.Risiko = risk;
			}
			return fn;
		}
		
		#region Drag&Drop
		
		/// <summary>
		/// Formats CanDrop accepts: the object forms of a dragged folder and of a dragged risk.
		/// </summary>
		protected static HashSet<string> m_formats = new HashSet<string>(new string[]
		{
			"risikofolder.data",
			"rn.data"
		});
		
		/// <summary>
		/// Removing first means a move inside the same folder does not duplicate the entry, and
		/// sourcedeleted reports whether it happened. A folder target gives up its folder index to
		/// the new folder. For a risk target, the loop walks up to the nearest folder node and
		/// inserts after it. With nodes F0, F1, R0 and before = R0: i=2 is a risk and i=1 is F1 at
		/// folder index 1, so findex = 2. With no folder above, findex stays 0.
		/// </summary>
		protected void InsertFolderBefore(RiskFolder f, TreeNode before, ref bool sourcedeleted)
		{
			sourcedeleted = m_folder.RemoveFolder(f);
			int index = 0;
			if (before == null) index = Nodes.Count;
			else index = Nodes.IndexOf(before);
			int findex = 0;
			if (before == null) findex = m_folder.Folder.Length;
			else
			{
				// Gehe alle nodes hinauf bis eine risikofolder node gefunden wird.
				for (int i = index; i >= 0; --i)
				{
					RiskFolderNode rfn = Nodes[i] as RiskFolderNode;
					if (rfn != null)
					{
						findex = Array.IndexOf(m_folder.Folder, rfn.Folder) + (i == index ? 0 : 1);
						break;
					}
				}
			}
			m_folder.AddFolder(findex, f);
		}
		/// <summary>
		/// Same scheme for risks, but the new risk takes the position of the nearest risk node at
		/// or above the target, with no +1. With no risk node found, findex stays 0.
		/// </summary>
		protected void InsertRiskBefore(teldarel.data.Risiko risiko, TreeNode before, ref bool sourcedeleted)
		{
			sourcedeleted = m_folder.RemoveRisiko(risiko.id);
			int index = 0;
			if (before == null) index = Nodes.Count;
			else index = Nodes.IndexOf(before);
			int findex = 0;
			if (before == null) findex = m_folder.Risiken.Length;
			else
			{
				// Gehe alle nodes hinauf bis ein Risiko gefunden wird.
				for (int i = index; i >= 0; --i)
				{
					IRisikoChild rc = Nodes[i] as IRisikoChild;
					if (rc != null)
					{
						findex = Array.IndexOf(m_folder.Risiken, rc.Risiko.id);
						break;
					}
				}
			}
			m_folder.AddRisiko(findex, risiko.id);
		}

		protected RiskFolder DropFolder(DropData drop)
		{
			moveablefeld freedable = drop.element as moveablefeld;
			return freedable.feld;
		}
		protected teldarel.data.Risiko DropRisk(DropData drop)
		{
			moveablerisk moveable = drop.element as moveablerisk;
			return moveable.risk;
		}
		void IDropTarget.ParentInsertChildBefore(DropData drop)
		{
			if (drop.element is moveablefeld)
			{
				InsertFolderBefore(DropFolder(drop), drop.oldchild as TreeNode,ref drop.SourceDeleted);
			}
			if(drop.element is moveablerisk)
			{
				InsertRiskBefore(DropRisk(drop), drop.oldchild as TreeNode,ref drop.SourceDeleted);
			}
		}
		/// <summary>
		/// Inserting after a node is done as inserting before its successor. After the last node,
		/// null appends.
		/// </summary>
		void IDropTarget.ParentInsertChildAfter(DropData drop)
		{
			int nodeindex = Nodes.IndexOf(drop.oldchild as TreeNode);
			TreeNode after = null;
			if (nodeindex < Nodes.Count - 1) after = Nodes[nodeindex + 1];
			if (drop.element is moveablefeld)
			{
				InsertFolderBefore(DropFolder(drop), after,ref drop.SourceDeleted);
			}
			if (drop.element is moveablerisk)
			{
				InsertRiskBefore(DropRisk(drop), after, ref drop.SourceDeleted);
			}
		}
		void IDropTarget.DropInside(DropData drop)
		{
			if (drop.element is moveablefeld)
			{
				InsertFolderBefore(DropFolder(drop), null,  ref drop.SourceDeleted);
			}
			if (drop.element is moveablerisk)
			{
				InsertRiskBefore(DropRisk(drop), null, ref drop.SourceDeleted);
			}
		}
		/// <summary>
		/// Prefers the object forms and falls back to rebuilding from the XML text forms. It
		/// returns null if none is present.
		/// </summary>
		IDragData IDropTarget.FromDragData(IDataObject data)
		{
			object o = data.GetData("risikofolder.data");
			if (o is moveablefeld)
				return o as IDragData;
			o = data.GetData("rn.data");
			if (o is moveablerisk)
				return o as IDragData;

			string xml = (string)data.GetData("risikofolder.data.xml");
			if (!string.IsNullOrEmpty(xml))
			{
				return new moveablefeld(xml);
			}
			xml = (string)data.GetData("rn.data.xml");
			if (!string.IsNullOrEmpty(xml))
			{
				return new moveablerisk(xml);
			}
			return null;
		}
		/// <summary>
		/// Only the object formats are checked, so data that offers only the XML forms is refused
		/// here.
		/// </summary>
		bool IDropTarget.CanDrop(IDataObject formats)
		{
			return m_formats.Overlaps(formats.GetFormats());
		}

		/// <summary>
		/// Drags only folders, offering each both as an object and as XML text.
		/// </summary>
		IDataObject IDragSource.CreateDragData()
		{
			DataObject dobj = new DataObject();

			moveablefeld md = new moveablefeld(this.Folder);

			
			dobj.SetData("risikofolder.data",md);
			dobj.SetData("risikofolder.data.xml", md.text);
			return dobj;
		}
		/// <summary>
		/// Called after a move. It raises RemoveMe with false, which for a parent RiskFolderNode
		/// drops the folder from its model.
		/// </summary>
		void IDragSource.DeleteSource()
		{
			OnRemoveMe(false);
		}
		DragDropEffects IDragSource.GetAllowedEffects()
		{
			return DragDropEffects.Move;
		}
				
		#endregion
	}
}
