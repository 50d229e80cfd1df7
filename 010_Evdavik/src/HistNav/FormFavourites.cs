/*
 * Shows a tree of favourites in a drag-and-drop tree view, where each node wraps a favourite item
 * or folder, and offers toolbar buttons to add the node selected in another tree view, add a
 * folder, or delete an entry. Every add or delete changes both the tree nodes and the owning
 * folder's item list, so the two stay in step. FavoriteInventar swaps the whole tree in or out
 * through its root folder. A double-click on a non-folder entry navigates to its target and then
 * raises NavigatedTo.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using HistNav;

namespace HistNav
{
    public class FormFavourites : System.Windows.Forms.UserControl
    {
        private System.Windows.Forms.TreeView m_NavigateTarget;

        public System.Windows.Forms.TreeView NavigateTarget
        {
            get { return m_NavigateTarget; }
            // Copies each keyed image of the new target's image list into imageList1, so
            // favourites can show the same icons by key. Assigning the same tree again does
            // nothing.
            set
            {
                if (m_NavigateTarget != value)
                {
                    m_NavigateTarget = value;
                    if (value != null && value.ImageList != null && value.ImageList.Images != null)
                    {
                        foreach (string key in value.ImageList.Images.Keys)
                            imageList1.Images.Add(key, value.ImageList.Images[key]);
                    }
                }
            }
        }
        /// <summary>
        /// Walks every node depth-first and lets each refresh its displayed title.
        /// </summary>
        public void UpdateTarget()
        {
            UpdateNode(this.treeView1.Nodes);
        }
        protected void UpdateNode(TreeNodeCollection nodes)
        {
            if (nodes == null) return;
            // The foreach cast requires every node in the tree to be a FavouriteTreeNode; any
            // other node type throws InvalidCastException.
            foreach (FavouriteTreeNode node in nodes)
            {
                node.UpdateTitle();
                UpdateNode(node.Nodes);
            }
        }
        /// <summary>
        /// Handlers receive the target only after its navigation has already run.
        /// </summary>
        public delegate void NavigatedToHandler(INavigateTarget target);
        public event NavigatedToHandler NavigatedTo;
        #region Designer generated code
        private System.Windows.Forms.ToolStrip toolStrip1;
        private DDT.DragDropTreeView treeView1;
        private System.Windows.Forms.ToolStripButton AddFolder;
        private System.Windows.Forms.ToolStripButton DeleteItem;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ImageList imageList1;
        #endregion

        private System.Windows.Forms.ToolStripButton AddCurrentItem;

        /// <summary>
        /// The tree is still empty here, so AddFavourite makes this localized default folder the
        /// single root node.
        /// </summary>
        public FormFavourites()
        {
            InitializeComponent();
            FavoriteFolder folder = new FavoriteFolder();
            folder.Name = Evdavik.Central.Instance.Get<Evdavik.ILocalizeString>(Evdavik.Sole.Translator)["Favourites.DefaultFolder"];
            AddFavourite(folder);
            Evdavik.ILocalizeString t = Evdavik.Central.Instance.Get<Evdavik.ILocalizeString>(Evdavik.Sole.Translator);
            AddCurrentItem.Text = t["AddCurrentItem.Text"];
            AddFolder.Text = t["AddFolder.Text"];
            DeleteItem.Text = t["DeleteItem.Text"];
            AddCurrentItem.ToolTipText = t["AddCurrentItem.ToolTipText"];
            AddFolder.ToolTipText = t["AddFolder.ToolTipText"];
            DeleteItem.ToolTipText = t["DeleteItem.ToolTipText"];
        }
        /// <summary>
        /// Yields null when nothing is selected or the selected node is not a FavouriteTreeNode.
        /// </summary>
        FavoriteItem SelectedItem
        {
            get
            {
                FavouriteTreeNode node = this.treeView1.SelectedNode as FavouriteTreeNode;
                if (node == null) return null;
                return node.Item;
            }
            set
            {
                FavoriteItem tag = value;
                FavoriteItem self = this.SelectedItem;
            }
        }
        /// <summary>
        /// An empty tree takes the item as root. Otherwise the anchor is the selected node, or the
        /// root if none is selected.
        /// </summary>
        void AddFavourite(FavoriteItem r)
        {
            if (this.treeView1.Nodes.Count == 0)
            {
                this.treeView1.Nodes.Add(new FavouriteTreeNode(r));
                return;
            }
            FavouriteTreeNode selNode = this.treeView1.SelectedNode as FavouriteTreeNode;
            if (selNode==null)
                selNode = this.treeView1.Nodes[0] as FavouriteTreeNode;
            FavouriteTreeNode newNode = new FavouriteTreeNode(r);
            // A folder anchor gets the item appended both to its model and to its child nodes, and
            // is expanded so the new entry shows.
            if (selNode.Item.IsFolder)
            {
                ((FavoriteFolder)selNode.Item).AddItem(r);
                selNode.Nodes.Add(newNode);
                selNode.Expand();
            }
            else
            {
                // A non-folder anchor gets the item inserted right after it in its parent folder.
                // For example, an anchor at index 2 puts the new item at index 3. This relies on
                // every non-folder node having a parent, and the root is always created as a
                // folder.
                FavouriteTreeNode parent = selNode.Parent as FavouriteTreeNode;
                int index = parent.Nodes.IndexOf(selNode);
                ((FavoriteFolder)parent.Item).Insert(index + 1, r);
                parent.Nodes.Insert(index + 1, newNode);
            }
            newNode.EnsureVisible();
        }
        private void AddFolder_Click(object sender, EventArgs e)
        {            
            AddFavourite(new FavoriteFolder(Evdavik.Central.Instance.Get<Evdavik.ILocalizeString>(Evdavik.Sole.Translator)["Favourites.NewFolder"]));
        }

        /// <summary>
        /// The root has no parent, so it can never be deleted.
        /// </summary>
        private void DeleteItem_Click(object sender, EventArgs e)
        {
            if (this.treeView1.SelectedNode != null && this.treeView1.SelectedNode.Parent != null)
            {
                FavouriteTreeNode node = (FavouriteTreeNode)this.treeView1.SelectedNode;
                FavouriteTreeNode parent = node.Parent as FavouriteTreeNode;
                FavouriteTreeNode next;
                // Chooses the node to select after deletion: the next sibling, else the previous
                // one, else the parent. With 3 siblings and the last one (index 2) deleted, index
                // 3 becomes 1. With a single child, 1 becomes -1, so the parent is selected.
                int index = parent.Nodes.IndexOf(node) + 1;
                if (index >= parent.Nodes.Count) index -= 2;
                if (index >= 0)
                    next = parent.Nodes[index] as FavouriteTreeNode;
                else
                    next = parent;
                (parent.Item as FavoriteFolder).RemoveItem(node.Item);
                node.Parent.Nodes.Remove(node);
                this.treeView1.SelectedNode = next;
            }
        }

        /// <summary>
        /// Recomputes the icon key from the expanded and selected state, so a folder switches
        /// between its open and closed images.
        /// </summary>
        private void treeView1_AfterCollapse(object sender, System.Windows.Forms.TreeViewEventArgs e)
        {
            e.Node.ImageKey = (e.Node as FavouriteTreeNode).Item.ImageKey(e.Node.IsExpanded, e.Node.IsSelected);
        }

        private void treeView1_AfterExpand(object sender, System.Windows.Forms.TreeViewEventArgs e)
        {
            e.Node.ImageKey = (e.Node as FavouriteTreeNode).Item.ImageKey(e.Node.IsExpanded, e.Node.IsSelected);
        }
        /// <summary>
        /// Builds nodes depth-first in folder order, mirroring the nested FavoriteFolder structure.
        /// </summary>
        void AddTree(TreeNodeCollection tnc, FavoriteItem item)
        {
            FavouriteTreeNode node = new FavouriteTreeNode(item);
            tnc.Add(node);
            if (item.IsFolder)
                foreach (FavoriteItem fitem in ((FavoriteFolder)item).Favourites)
                    AddTree(node.Nodes, fitem);
        }
        /// <summary>
        /// The root node's folder holds the whole favourites hierarchy. The getter returns null for
        /// an empty tree, and the setter rebuilds all nodes and expands them.
        /// </summary>
        public FavoriteFolder FavoriteInventar
        {
            get {
                if (this.treeView1.Nodes.Count == 0) return null;
                return (this.treeView1.Nodes[0] as FavouriteTreeNode).Item as FavoriteFolder;
            }
            set
            {
                this.treeView1.Nodes.Clear();
                AddTree(this.treeView1.Nodes, value);
                this.treeView1.ExpandAll();
            }
        }

        private void treeView1_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
        {
        }
        /// <summary>
        /// Always asks for 200 by 200, whatever size is proposed.
        /// </summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            return new Size(200, 200);
        }
        private void AddCurrentItem_Click(object sender, EventArgs e)
        {
            if (this.NavigateTarget != null)
            {
                TreeNode node = this.NavigateTarget.SelectedNode;
                // Only selected nodes that implement INavigateTarget can be added; the is-check
                // also rejects a null selection.
                if (node != null && node is INavigateTarget)
                {
                    AddFavourite(new Favorite(node as INavigateTarget));
                }
            }
        }

        private void treeView1_DoubleClick(object sender, EventArgs e)
        {
            FavoriteItem fi = this.SelectedItem;
            // Folders are ignored, so a double-click on them only does the tree view's default
            // expand or collapse.
            if (fi != null && !fi.IsFolder)
            {
                (fi as Favorite).NavigateTo();
                if (NavigatedTo != null)
                    NavigatedTo((fi as Favorite).Target);
            }
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
        this.components = new System.ComponentModel.Container();
        System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormFavourites));
        this.toolStrip1 = new System.Windows.Forms.ToolStrip();
        this.AddCurrentItem = new System.Windows.Forms.ToolStripButton();
        this.AddFolder = new System.Windows.Forms.ToolStripButton();
        this.DeleteItem = new System.Windows.Forms.ToolStripButton();
        this.treeView1 = new DDT.DragDropTreeView();
        this.imageList1 = new System.Windows.Forms.ImageList(this.components);
        this.toolStrip1.SuspendLayout();
        this.SuspendLayout();
        // 
        // toolStrip1
        // 
        this.toolStrip1.CanOverflow = false;
        this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
        this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.AddCurrentItem,
            this.AddFolder,
            this.DeleteItem});
        this.toolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow;
        this.toolStrip1.Location = new System.Drawing.Point(0, 0);
        this.toolStrip1.Name = "toolStrip1";
        this.toolStrip1.Size = new System.Drawing.Size(150, 25);
        this.toolStrip1.TabIndex = 0;
        this.toolStrip1.Text = "toolStrip1";
        // 
        // AddCurrentItem
        // 
        this.AddCurrentItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
        this.AddCurrentItem.Image = ((System.Drawing.Image)(resources.GetObject("AddCurrentItem.Image")));
        this.AddCurrentItem.ImageTransparentColor = System.Drawing.Color.Magenta;
        this.AddCurrentItem.Name = "AddCurrentItem";
        this.AddCurrentItem.Size = new System.Drawing.Size(23, 22);
        this.AddCurrentItem.Text = "toolStripButton1";
        this.AddCurrentItem.ToolTipText = "Aktuelle Seite zu Favoriten hinzufügen";
        this.AddCurrentItem.Click += new System.EventHandler(this.AddCurrentItem_Click);
        // 
        // AddFolder
        // 
        this.AddFolder.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
        this.AddFolder.Image = ((System.Drawing.Image)(resources.GetObject("AddFolder.Image")));
        this.AddFolder.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
        this.AddFolder.ImageTransparentColor = System.Drawing.Color.Magenta;
        this.AddFolder.Name = "AddFolder";
        this.AddFolder.Size = new System.Drawing.Size(23, 22);
        this.AddFolder.Text = "Neuer Ordner";
        this.AddFolder.Click += new System.EventHandler(this.AddFolder_Click);
        // 
        // DeleteItem
        // 
        this.DeleteItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
        this.DeleteItem.Image = ((System.Drawing.Image)(resources.GetObject("DeleteItem.Image")));
        this.DeleteItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
        this.DeleteItem.ImageTransparentColor = System.Drawing.Color.Magenta;
        this.DeleteItem.Name = "DeleteItem";
        this.DeleteItem.Size = new System.Drawing.Size(23, 22);
        this.DeleteItem.Text = "Löschen";
        this.DeleteItem.Click += new System.EventHandler(this.DeleteItem_Click);
        // 
        // treeView1
        // 
        this.treeView1.AllowDrop = true;
        this.treeView1.Dock = System.Windows.Forms.DockStyle.Fill;
        this.treeView1.HideSelection = false;
        this.treeView1.ImageIndex = 0;
        this.treeView1.ImageList = this.imageList1;
        this.treeView1.LabelEdit = true;
        this.treeView1.Location = new System.Drawing.Point(0, 25);
        this.treeView1.Name = "treeView1";
        this.treeView1.SelectedImageIndex = 0;
        this.treeView1.ShowRootLines = false;
        this.treeView1.Size = new System.Drawing.Size(150, 125);
        this.treeView1.TabIndex = 1;
        this.treeView1.AfterCollapse += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterCollapse);
        this.treeView1.DoubleClick += new System.EventHandler(this.treeView1_DoubleClick);
        this.treeView1.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.treeView1_AfterLabelEdit);
        this.treeView1.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterSelect);
        this.treeView1.AfterExpand += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterExpand);
        // 
        // imageList1
        // 
        this.imageList1.Images.AddRange(Evdavik.Commands.Properties.Resources.Placeholders(3)); // the stored imageList1.ImageStream is not available: plain placeholder images
        this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
        this.imageList1.Images.SetKeyName(0, "Folder");
        this.imageList1.Images.SetKeyName(1, "FolderOpen");
        this.imageList1.Images.SetKeyName(2, "Transparent");
        // 
        // FormFavourites
        // 
        this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.Controls.Add(this.treeView1);
        this.Controls.Add(this.toolStrip1);
        this.Name = "FormFavourites";
        this.toolStrip1.ResumeLayout(false);
        this.toolStrip1.PerformLayout();
        this.ResumeLayout(false);
        this.PerformLayout();
        }
        #endregion

        /// <summary>
        /// Label is null when the edit is cancelled, in which case the item's title is left as it
        /// was.
        /// </summary>
        private void treeView1_AfterLabelEdit(object sender, NodeLabelEditEventArgs e)
        {
            if (e.Node is FavouriteTreeNode && e.Label != null)
                (e.Node as FavouriteTreeNode).Item.NodeTitle = e.Label;
        }
    }
}
