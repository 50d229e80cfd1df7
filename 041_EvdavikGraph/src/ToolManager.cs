/*
 * Keeps a registry of drawing tools keyed by name and binds each one to a command in a
 * CommandAgent, so that invoking the command makes that tool current. The AddTool overloads and
 * AddSplitTool store the tool, install its activation handler under the tool's name and can attach
 * a toolbar item. Setting Current resets the previous tool, rewrites the check mark of every
 * registered tool and raises ToolChanged. HideToolsNotIn shows or hides the commands by each
 * tool's level bit mask. CopyFormatTool is a one-click tool that copies the selection master's
 * styles onto the object under the pointer.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Undo;
using Evdavik.Commands;


namespace Evdavik.Graph
{


    #region ToolManager
    public class ToolManager : IEnumerable<Tool>
    {
		public ShapeTemplate Template
		{
			get;
		}

		/// <summary>
		/// Undo stack that the tools push their insert and drag records onto. The constructor does
		/// not set it, so it must be assigned before a tool commits an edit.
		/// </summary>
		public CommandStack undo
		{
		    get{return m_undo;}
		    set{m_undo=value;}
	    }
        public delegate void ToolChangedDelegate();
        public event ToolChangedDelegate ToolChanged;
        public ToolManager(CommandAgent agent,ShapeTemplate template )
        {
            // Names compare culture-invariantly and case-sensitively. A duplicate name makes
            // Dictionary.Add throw.
            m_tools = new Dictionary<string, Tool>(StringComparer.InvariantCulture);
            m_agent = agent;
	        Template = template;
        }
		
		[Browsable(false)]
		public Tool Current { 
			get { return m_current; } 
			// The old tool's ResetTool runs before the switch so it can hide its temporary
			// markers. m_agent is indexed by the tool's name, so the new tool must already be
			// registered through AddTool or AddSplitTool.
			set { 
                if(m_current!=null) {
                    m_current.ResetTool();
                    m_agent[m_current.Name].Check=false;
                }
                m_current = value;
                m_agent[m_current.Name].Check=true;
					OnToolChanged();} }
       
        protected void OnToolChanged()
        {
            // Every tool's check state is rewritten, so only the current tool stays checked.
            foreach(KeyValuePair<string,Tool> pair in m_tools)
                m_agent[pair.Key].Check=pair.Value==m_current;
            if(ToolChanged!=null)
                ToolChanged();
        }

		public void AddTool(Tool tool)
		{
			// Add throws on a duplicate name before SetCommand runs, so the agent is left
			// unchanged in that case.
			m_tools.Add(tool.Name,tool);
			m_agent.SetCommand(tool.Name,tool.ActivateHandler());
		}

		public void AddTool(Tool tool,ToolStripItem button)
		{
			m_tools.Add(tool.Name,tool);
			m_agent.SetCommand(tool.Name,tool.ActivateHandler());
			m_agent[tool.Name].AddItem(button);

		}

		public void AddSplitTool(Tool tool,ToolStripSplitButton button)
		{
			m_tools.Add(tool.Name,tool);
			m_agent.SetCommand(tool.Name,tool.ActivateHandler());
			m_agent[tool.Name].AddItem(button);

		}

        public Tool this[string name]{ get{return m_tools[name];}}

		/// <summary>
		/// For example, a tool with mask 5 (binary 101) is hidden at levels 0 and 2 and shown at
		/// level 1.
		/// </summary>
		public void HideToolsNotIn(int level)
		{
			foreach(KeyValuePair<string,Tool> pair in m_tools)
				m_agent[pair.Key].Visible=!pair.Value.HideInLevel(level);
		}

        IEnumerator<Tool> IEnumerable<Tool>.GetEnumerator()
        {
            return m_tools.Values.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_tools.Values.GetEnumerator();
        }

        
		protected Dictionary<string,Tool> m_tools;
		protected Tool m_current;
		protected CommandAgent m_agent;
		protected CommandStack m_undo;
    }
    #endregion
    #region other Tools
	public class CopyFormatTool:Tool
	{
		public CopyFormatTool(ToolManager manager,string name):base(manager,name)
		{
			m_CursorResource="";
			m_Cursor=Cursors.Arrow;
		}

		public override void ResetTool()
		{
		}

		/// <summary>
		/// Always returns null, so no drag follows and MoveTool and EndTool never receive a
		/// ToolInfo from this tool.
		/// </summary>
		public override ToolInfo BeginTool(GraphControl c,Point dragStart)
		{
		    if (c.Layer == null)
                return null;
			HitTestInfo hti=new HitTestInfo(c.ControlToDoc(dragStart),c.Transform,
				HitAreas.Default,0);
			c.Layer.HitTest(hti);
			if(hti.ResultCount>0)
			{
				// After Sort, the first result is the one the click acts on.
				hti.Sort();
				GraphObject result=hti.Results[0].Result;
				HitAreas area=hti.Results[0].Area;
					
                // Nothing happens when there is no selection master. The styles are changed
                // directly, without an undo record.
                GraphObject master = c.Layer.Selection.Master;
                if (result != null && master != null)
                {
                    result.Styles.CopyPropertiesFrom(master.Styles);
                    result.InvalidateAll();
                }
            }

			return null;
		}

		public override void MoveTool(ToolInfo info,Point drag)
		{
		}

		public override void HoverTool(GraphControl c,Point drag)
		{
		}

		public override void EndTool(ref ToolInfo info,Point drag)
		{

		}
	}
    #endregion
}
