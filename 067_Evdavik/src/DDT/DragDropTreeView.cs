using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Drawing.Drawing2D;

/// <summary>
/// Drag and drop functionality for treeview's nodes, that have to implement interface IDragSource or IDropTarget.
/// Allows you to drag nodes inside the tree (<see cref="Control.ModifierKeys"/> equal to move),
/// or create a copy of the dragged node and drop it elsewhere(<see cref="Control.ModifierKeys"/> = copy).
/// </summary>
namespace DDT
{
    /// <summary>
    /// Tree view that is itself a drop target and a drag-drop node, so nodes can be dropped
    /// straight into its root collection as well as into nodes that implement IDropTarget.
    /// </summary>
    public class DragDropTreeView : TreeView,
        // some interfaces we're going to implement
        IDropTarget, IDragDropNode {
        // my members
        protected dropaction m___dropaction;
        /// <summary>
        /// Node currently highlighted as drop target; null whenever no drop position is active,
        /// which also switches off the custom-draw insertion line.
        /// </summary>
        protected IDragDropNode m___droptarget;
        protected IDragSource m_dragsource;
        protected enum dropaction:int { none=0,before=1,inside=2,after=3 };
        // window message and custom draw values
        private const int WM_REFLECT_NOTIFY = 0x2000 + 0x004E;
        private const int NM_CUSTOMDRAW = -12;
        private const int CDDS_STAGEMASK = 0xFFFF;
        private const int CDDS_PREPAINT = 1;
        private const int CDDS_POSTPAINT = 2;
        private const int CDRF_DODEFAULT = 0;
        private const int CDRF_NOTIFYPOSTPAINT = 0x10;
        private const int CDRF_NOTIFYITEMDRAW = 0x20;
        /// <summary>
        /// AllowDrop must be true or the drag events below are never raised for this control.
        /// </summary>
        public DragDropTreeView() {
            AllowDrop = true;
        }
        /// <summary>
        /// Always clears the previous target first, so at most one node is highlighted at a time.
        /// Only an inside drop gets a back color; before and after are shown by the line drawn in
        /// WndProc.
        /// </summary>
        protected void SetDropTarget(IDragDropNode Value,dropaction action) {
            // adjust dropTarget and dropAction
            // restore backcolor of the previous
            if (m___droptarget != null) {
                m___droptarget.DTBackColor = Color.Transparent;
                m___dropaction = dropaction.none;
                Invalidate(m___droptarget.DTBounds);
                // The whole control is repainted as well, because the insertion line is drawn by
                // the post-paint stage and not just inside the node bounds.
                Invalidate();
                m___droptarget = null;
            }
            // set new
            if (Value != null) {
                m___droptarget = Value;
                if (action == dropaction.inside) Value.DTBackColor = Color.LightBlue;
                m___dropaction = action;
                Invalidate(m___droptarget.DTBounds);
                Invalidate();
            }
        }
        #region TreeView events handling
        protected override void OnItemDrag(ItemDragEventArgs e) {
            base.OnItemDrag(e);
            // the node that is being dragged must implement IDragSource
            if (e.Item is IDragSource) {
                // ok - remember the information we need
                m_dragsource = (IDragSource)e.Item;
                // Selecting the dragged node keeps it visibly marked while DoDragDrop runs its
                // modal loop.
                SelectedNode = (TreeNode)e.Item;

                // create data object
                IDataObject obj = m_dragsource.CreateDragData();
                // if data object is null drag-and-drop doesn't make sense
                if (obj != null) {
                    // do drag and drop and store results
                    DragDropEffects ddeffect = DoDragDrop(obj, m_dragsource.GetAllowedEffects());
                    // what shall do the source?
                    // 1. Nothing yet defined
                    if (DropTarget != null)
                        SetDropTarget(null, dropaction.none);
                    else
                        // 2. Remove node from tree and reorganize the data
                        if (ddeffect == DragDropEffects.Move && m_dragsource != null)
                            m_dragsource.DeleteSource();
                }
            }
            // release it
            m_dragsource = null;
        }
        /// <summary>
        /// Runs on every mouse move during a drag, so each call resets the target and then
        /// recomputes it from the node under the cursor.
        /// </summary>
        protected override void OnDragOver(DragEventArgs drgevent) {
            base.OnDragOver(drgevent);
            // translate X and Y to client coordinates
            Point pt = PointToClient(new Point(drgevent.X, drgevent.Y));
            // find out the node that we're over
            TreeNode n = GetNodeAt(pt);
            // initial values
            SetDropTarget(null, dropaction.none);
            // None is the default: over empty space or a node that accepts nothing, the drop is
            // refused.
            drgevent.Effect = DragDropEffects.None;
            if (n != null) {
                // if node accepts the data inside ...
                bool inside = n is IDropTarget && ((IDropTarget)n).CanDrop(drgevent.Data);
                // ..or its parent accepts it next to the node
                if (n is IDropTargetSibling && ((IDropTargetSibling)n).HasDragDropParent()
                    && ((IDropTargetSibling)n).DragDropParent().CanDrop(drgevent.Data)) {
                    // before
                    if ((inside && (pt.Y - n.Bounds.Top) < 3) ||
                        (!inside && pt.Y <= n.Bounds.Top + n.Bounds.Height / 2)) {
                        drgevent.Effect = DDE;
                        SetDropTarget((IDragDropNode)n, dropaction.before);
                    }
                    else
                        if ((inside && n.Bounds.Bottom - pt.Y < 3) ||
                            (!inside && pt.Y > n.Bounds.Top + n.Bounds.Height / 2)) {
                            drgevent.Effect = DDE;
                            SetDropTarget((IDragDropNode)n, dropaction.after);
                        }
                }
                //  check inside
                if (DropTarget == null && inside) {
                    drgevent.Effect = DDE;
                    SetDropTarget((IDragDropNode)n, dropaction.inside);
                }
            }
        }
        /// <summary>
        /// Shift or Ctrl turns a move into a copy; with no modifier the effect is always Move.
        /// </summary>
        private DragDropEffects DDE {
            get {
                // we use shift or ctrl for DropAction.Copy
                if ((ModifierKeys & (Keys.Shift | Keys.Control)) == 0)
                    return DragDropEffects.Move;
                return DragDropEffects.Copy;
            }
        }
        /// <summary>
        /// The effect stays None unless a handler actually takes the data, so the source does not
        /// delete its node after a failed drop.
        /// </summary>
        protected override void OnDragDrop(DragEventArgs drgevent) {
            base.OnDragDrop(drgevent);
            drgevent.Effect = DragDropEffects.None;
            DragDropEffects ddeffect = DDE;
            if (DropTarget != null) {
                if (CurrentAction == dropaction.before || CurrentAction == dropaction.after) {
                    // custom PARENT, that's where we'll pass data object to
                    IDropTargetSibling THIS = DropTarget as IDropTargetSibling;
                    if (THIS != null && THIS.HasDragDropParent() && THIS.DragDropParent().CanDrop(drgevent.Data)) {
                        // let the parent insert the data next to the target
                        DropData drop = new DropData(THIS.DragDropParent().FromDragData(drgevent.Data), ddeffect, DropTarget);
                        if (CurrentAction == dropaction.before)
                            THIS.DragDropParent().ParentInsertChildBefore(drop);
                        if (CurrentAction == dropaction.after)
                            THIS.DragDropParent().ParentInsertChildAfter(drop);
                        // When the target already removed the source node through PrepareMove,
                        // m_dragsource is cleared so OnItemDrag does not call DeleteSource again.
                        if (drop.SourceDeleted) m_dragsource = null;
                        drgevent.Effect = ddeffect;
                    }
                }
                if (CurrentAction == dropaction.inside) {
                    // custom THIS, that's where we'll pass data object to
                    IDropTarget THIS = DropTarget as IDropTarget;
                    if (THIS != null && THIS.CanDrop(drgevent.Data)) {
                        // call DropInside
                        DropData drop = new DropData(THIS.FromDragData(drgevent.Data), ddeffect, DropTarget);
                        THIS.DropInside(drop);
                        if (drop.SourceDeleted)
                            m_dragsource = null;
                        drgevent.Effect = ddeffect;
                    }
                }
                // anyways, release dropTarget
                SetDropTarget(null, dropaction.none);
            }
        }
        protected override void OnDragLeave(EventArgs e) {
            SetDropTarget(null, dropaction.none);
        }
        /// <summary>
        /// base.WndProc runs first so the default handling is done before m.Result is overwritten
        /// for custom draw.
        /// </summary>
        protected override void WndProc(ref Message m) {
            // nothing special
            base.WndProc(ref m);
            // we interested in messages, generated by tree view only
            if (m.Msg == WM_REFLECT_NOTIFY) {
                // get NMHDR for the event
                NMHDR nm = (NMHDR)(Marshal.PtrToStructure(m.LParam, typeof(NMHDR)));
                // check is it custom draw event
                if (DropTarget != null && nm.code == NM_CUSTOMDRAW) {
                    // The same LParam holds an NMHDR at its start, so it is read again as the
                    // larger custom-draw structure once the code is known.
                    NMCUSTOMDRAWINFO Custom = (NMCUSTOMDRAWINFO)(Marshal.PtrToStructure(m.LParam, typeof(NMCUSTOMDRAWINFO)));
                    switch (Custom.dwdrawstage & CDDS_STAGEMASK) {
                        // initial step, return CDRF_NOTIFYITEMDRAW
                        case CDDS_PREPAINT: {
                                // Requests post-paint notifications so the insertion line can be
                                // drawn over the finished tree.
                                m.Result = new IntPtr(CDRF_NOTIFYITEMDRAW | CDRF_NOTIFYPOSTPAINT);
                                break;
                            }
                        // after paint of item, draw insertion indicator
                        case CDDS_POSTPAINT: {
                                // get Graphics for device context
                                Graphics gr = Graphics.FromHdc(Custom.hdc);
                                // get node bounds
                                Rectangle rcBounds = DropTarget.DTBounds;
                                // draw insertion line at the node's top or bottom
                                gr.SmoothingMode = SmoothingMode.AntiAlias;
                                // A 2-pixel line drawn 1 pixel inside the node edge, so it stays
                                // within the node bounds that were invalidated.
                                Pen p = new Pen(Color.DarkBlue, 2) {
                                    // arrow
                                    StartCap = LineCap.Round,
                                    EndCap = LineCap.Triangle
                                };
                                if (CurrentAction == dropaction.before)
                                    gr.DrawLine(p, rcBounds.Left, rcBounds.Top + 1, rcBounds.Right, rcBounds.Top + 1);
                                if (CurrentAction == dropaction.after)
                                    gr.DrawLine(p, rcBounds.Left, rcBounds.Bottom - 1, rcBounds.Right, rcBounds.Bottom - 1);
                                p.Dispose();
                                // dispose resources
                                gr.Dispose();
                                // return that we've already drawn (what we need)
                                m.Result = new IntPtr(CDRF_DODEFAULT);
                                break;
                            }
                        default:
                            // let windows do its default custom draw function
                            m.Result = IntPtr.Zero;
                            break;
                    }
                }
            }
        }
        #endregion
        #region Interfaces implementation
        /// <summary>
        /// Only data that carries the "appnode" format can be dropped; any other drag is refused.
        /// </summary>
        public bool CanDrop(IDataObject data) {
            // we drop node, only if dragged data is of the node
            return Array.IndexOf(data.GetFormats(), "appnode") >= 0;
        }
        public void ParentInsertChildBefore(DropData drop) {
            // a node dropped next to itself stays where it is
            if (ReferenceEquals(drop.element, drop.oldchild)) { drop.SourceDeleted = true; return; }
            PrepareMove(drop);
            // Index is looked up after PrepareMove, because removing the moved node from this same
            // collection can shift the target's position. If the target is no longer in the root
            // collection, nothing is inserted.
            int i = Nodes.IndexOf((TreeNode)drop.oldchild);
            if (i >= 0) Nodes.Insert(i, (TreeNode)(object)drop.element);
        }
        public void ParentInsertChildAfter(DropData drop) {
            if (ReferenceEquals(drop.element, drop.oldchild)) { drop.SourceDeleted = true; return; }
            PrepareMove(drop);
            int i = Nodes.IndexOf((TreeNode)drop.oldchild);
            if (i >= 0) Nodes.Insert(i + 1, (TreeNode)(object)drop.element);
        }
        public void DropInside(DropData drop) {
            PrepareMove(drop);
            Nodes.Add((TreeNode)(object)drop.element);
        }
        /// <summary>
        /// Removes the moved node from its current parent or tree before it is inserted again,
        /// because a TreeNode cannot be in two collections at once. SourceDeleted makes this happen
        /// at most once per drop.
        /// </summary>
        protected void PrepareMove(DropData drop) {
            // in move operation, when we're inside our own tree, node will be first removed
            // only if it wasn't removed before - so drop.SourceDeleted can be true, but element equal to null
            TreeNode n = drop.element as TreeNode;
            if (!drop.SourceDeleted && n != null) {
                if (n.Parent != null)
                    n.Parent.Nodes.Remove(n);
                else
                    if (n.TreeView != null)
                    n.TreeView.Nodes.Remove(n);
                drop.SourceDeleted = true;
            }
        }

        public IDragData FromDragData(IDataObject data) {
            return (IDragData)data.GetData("appnode");
        }
        protected virtual IDragData FromDragObject(IDataObject d) {
            return null;
        }
        #endregion
        #region Interfaces members implementation

        protected dropaction CurrentAction {
            get {
                return m___dropaction;
            }
        }
        protected IDragDropNode DropTarget {
            get {
                return m___droptarget;
            }
        }

        /// <summary>
        /// Maps the drop-target highlight to the control's own back color when the whole tree is
        /// the target.
        /// </summary>
        public Color DTBackColor {
            get {
                return BackColor;
            }
            set {
                BackColor = value;
            }
        }

        /// <summary>
        /// As a drop target the tree covers its whole client area.
        /// </summary>
        public Rectangle DTBounds {
            get {
                return ClientRectangle;
            }
        }
        #endregion
        //
        #region -- NodeDeleting event handling --
        // my event - just to say node is to be deleted
        // usefull if you store some data along the node
        // and should cleanup in this event
        public event TreeViewCancelEventHandler NodeDeleting;
        /// <summary>
        /// Returns false when a handler sets Cancel, telling the caller not to delete the node.
        /// </summary>
        public virtual bool OnNodeDeleting(TreeNode node) {
            TreeViewCancelEventArgs e = new TreeViewCancelEventArgs(node, false, TreeViewAction.Unknown);
            NodeDeleting?.Invoke(this, e);
            return !e.Cancel;
        }
        #endregion
        private void InitializeComponent() {
            this.SuspendLayout();
            AllowDrop = true;
            this.HideSelection = false;
            this.ResumeLayout(false);
        }
    }
    public class DropData {
        public readonly DragDropEffects dragdropeffect;
        public readonly IDragData element;
        public readonly object oldchild;
        public bool SourceDeleted;
        /// <summary>
        /// oldchild is the node the drop is placed next to; it is null for an inside drop.
        /// </summary>
        public DropData(IDragData element, DragDropEffects dragdropeffect, object oldchild = null) {
            this.element = element;
            SourceDeleted = false;
            this.dragdropeffect = dragdropeffect;
            this.oldchild = oldchild;
        }
    }
}
