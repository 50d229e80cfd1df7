/*
 * Holds per-drag state for tools. ToolInfo keeps the tool, the control and the drag start and last
 * points. DragInfo adds the dragged object, a handle index starting at 0, and commands.
 * NodeDragInfo also rescales the dragged node's child nodes as its bounds change.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Undo;
using System.Collections.Generic;

namespace Evdavik.Graph
{
	public class ToolInfo
	{
		public Point DragStart, DragLast;
        protected Tool m_tool;
        protected GraphControl m_control;

        public ToolInfo(Tool tool, GraphControl control, Point DocumentDragStart)
		{
            m_tool = tool;
            m_control = control;
			DragStart = DragLast = DocumentDragStart;
		}
        public Tool tool { get { return m_tool; } }
        public GraphControl control { get { return m_control; } }
	}

    public class DragInfo : ToolInfo
    {
        public GraphObject DragObject;
        public int HandleIndex;
        public TargetedCommand[] commands;

        public DragInfo(Tool tool, GraphControl control, Point DocumentDragStart, GraphObject dragObject)
            :base(tool, control, DocumentDragStart)
        {
            DragObject = dragObject;
            HandleIndex = 0;
      	}
    }
    public class NodeDragInfo : DragInfo
    {
        protected List<NodeObj> childs;    
        protected NodeObj.RescaleF rescale;
        protected RectangleF m_oldBounds;
        public NodeAppendix appendix;

        public NodeDragInfo(Tool tool, GraphControl control, Point DocumentDragStart, NodeObj dragObject)
            :base(tool, control, DocumentDragStart, dragObject)
        {
            // Children are found once. rescale is created only when there are some, so otherwise
            // ModifyBounds does nothing.
            childs = control.Layer.FindChilds(dragObject);
            if (childs.Count > 0)
            {
            rescale = new NodeObj.RescaleF();
            }
            m_oldBounds = dragObject.AbsoluteRectangle;
        }
        /// <summary>
        /// Scales the children from the last bounds seen to the new ones, then stores the new
        /// bounds. Each call therefore applies only the change since the previous call: going from
        /// 100 to 200 wide and then to 300 scales by 2, then by 1.5.
        /// </summary>
        public void ModifyBounds(RectangleF newBounds)
        {
            if (rescale != null)
            {
                if (!m_oldBounds.Equals(newBounds))
                {
                    rescale.SetOldParentLocation(m_oldBounds, newBounds);
                    for (int i = 0; i < childs.Count; ++i)
                        childs[i].RescaleNoRedraw(rescale);
                    m_oldBounds = newBounds;
                }
            }
        }
    }
}
