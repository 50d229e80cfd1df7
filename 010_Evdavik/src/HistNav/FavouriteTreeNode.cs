/*
 * Tree node that shows one FavoriteItem and takes part in drag and drop of favourites. A drag
 * carries the node itself under its own data format name, and folder nodes accept drops. Each drop
 * first removes the node from its old parent in both the tree and the folder list. It then inserts
 * it in both at the same index, so tree order and model order stay parallel. The node also listens
 * to its item's PropertyChanged to refresh its text.
 */
using System;
using System.Collections.Generic;
using DDT;
using IDropTarget = DDT.IDropTarget;
using System.Windows.Forms;
using System.ComponentModel;



namespace HistNav
{
    public class FavouriteTreeNode : TreeNode, IDropTarget, IDragDropNode, IDragSource, IDragData, IDropTargetSibling
    {
        protected const string formatname = "graph.risiko.xml";

        public FavouriteTreeNode(FavoriteItem item)
        {
            Item = item;
            Text = item.NodeTitle;
            ImageKey = item.ImageKey(false, false);
            SelectedImageKey = item.ImageKey(false, true);
            if (string.IsNullOrEmpty(ImageKey)) 
            { 
                ImageIndex = -1;
            }
        }

        public void UpdateTitle()
        {
            Text = Item.NodeTitle;
        }
        public void ParentRemoveChild(IDragData element)
        {
        }
        protected void PrepareMove(DropData drop)
        {
            // The flag ensures the source is removed from its old parent only once for a given
            // DropData.
            FavouriteTreeNode node = drop.element as FavouriteTreeNode;
            if (!drop.SourceDeleted)
            {
                node.DeleteSource();
                drop.SourceDeleted = true;

            }
        }
        public void ParentInsertChildBefore(DropData drop)
        {
            // a node dropped next to itself stays where it is
            if (ReferenceEquals(drop.element, drop.oldchild)) { drop.SourceDeleted = true; return; }
            PrepareMove(drop);
            // The index is looked up after the source is removed. For example, with children A, B,
            // C and A dropped before C, removing A leaves B, C, so C is at index 1 and A is
            // inserted at 1, giving B, A, C.
            int index = Nodes.IndexOf(drop.oldchild as FavouriteTreeNode);
            if (index >= 0)
            {
                Nodes.Insert(index, drop.element as FavouriteTreeNode);
                (Item as FavoriteFolder).Insert(index,(drop.element as FavouriteTreeNode).Item);
            }
        }
        public void ParentInsertChildAfter(DropData drop)
        {
            // Marking the source deleted stops it from being removed when it is dropped next to
            // itself.
            if (ReferenceEquals(drop.element, drop.oldchild)) { drop.SourceDeleted = true; return; }
            PrepareMove(drop);
            int index = Nodes.IndexOf(drop.oldchild as FavouriteTreeNode);
            if (index >= 0)
            {
                // Same lookup after removal as above, but the node is inserted one past the
                // reference child.
                Nodes.Insert(index + 1, drop.element as FavouriteTreeNode);
                (Item as FavoriteFolder).Insert(index + 1, (drop.element as FavouriteTreeNode).Item);
            }
        }
        public void DropInside(DropData drop)
        {
            PrepareMove(drop);
            FavouriteTreeNode node = drop.element as FavouriteTreeNode;
            // A node dropped inside a folder goes to the end of both lists.
            Nodes.Add(node);
            (Item as FavoriteFolder).AddItem(node.Item); 
        }
        public IDragData FromDragData(System.Windows.Forms.IDataObject data)
        {
            object o = data.GetData(formatname);
            // Only payloads that are FavouriteTreeNode objects count as drag data.
            if (o is FavouriteTreeNode)
                return o as IDragData;

            return null;
        }
        DragDropEffects IDragSource.GetAllowedEffects()
        {
            return DragDropEffects.Copy | DragDropEffects.Move;
        }
        public bool CanDrop(System.Windows.Forms.IDataObject data)
        {
            // Only folder items can receive a drop inside them.
            if (!Item.IsFolder)
            {
                return false;
            }
            return (Array.IndexOf(data.GetFormats(), formatname) >= 0 && FromDragData(data) != null);
        } 
        public System.Drawing.Color DTBackColor
        {
            get { return this.BackColor; }
            set { BackColor = value; }
        }
        public System.Drawing.Rectangle DTBounds
        {
            get { return Bounds; }
        }
        public System.Windows.Forms.IDataObject CreateDragData()
        {
            // The drag payload is this node object itself, stored under the format name.
            return new DataObject(formatname, this);
        }
        public void DeleteSource()
        {
            ((this.Parent as FavouriteTreeNode).Item as FavoriteFolder).RemoveItem(Item);
            Parent.Nodes.Remove(this);
        }
        public bool HasDragDropParent()
        {
            return (Parent is IDropTarget);
        }
        public IDropTarget DragDropParent()
        {
            return Parent as IDropTarget;
        }

        private FavoriteItem m_item;
        public FavoriteItem Item
        {
            get {return m_item;}
            set 
            {
                // Moving the subscription keeps only the current item able to update this node.
                if (m_item != null)
                {
                    m_item.PropertyChanged -= OnPropertyModified;
                }
                m_item = value;
                if (m_item != null)
                {
                    m_item.PropertyChanged += OnPropertyModified;
                }
            }
        }

        protected void OnPropertyModified(object sender, PropertyChangedEventArgs args) 
        {
            // Only Name changes retitle the node, and only FavoriteFolder raises that name.
            if (args.PropertyName == "Name")
            {
                Text=(sender as FavoriteItem).NodeTitle;
            }
        }
    }

}
