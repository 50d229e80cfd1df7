/*
 * Wires the backward, forward and favourites toolbar buttons to a navigation history. The
 * constructor registers the Backward and Forward commands, and Initialize attaches the buttons to
 * them. Setting Navigator moves the Modified subscription to the new stack, so the commands'
 * enabled state follows whichever stack is current.
 */
using System;
using System.Windows.Forms;
using Evdavik.Basics;
using Evdavik.Commands;


namespace HistNav
{
	public class FavNavAgent
	{
		private DropDownList backward, forward;
		private DropDownFavourites favourites;
		protected NavigatorStack m_target;
		
		public FavNavAgent()
		{
			backward = new BackwardDropDownList();
			forward = new ForwardDropDownList();
            favourites = new DropDownFavourites();
			CommandAgent.Main.SetCommand("Backward", new EventHandler(backward.OnButtonClick));
			CommandAgent.Main.SetCommand("Forward",new EventHandler(forward.OnButtonClick));
		}
        public void SetFavourites(FavoriteFolder Inventar)
        {
            favourites.SetFavourites(Inventar);
        }

        public NavigatorStack Navigator
		{
			get
			{
				return m_target;
			}
			set
			{
				// Unsubscribing with a fresh delegate works because delegates on the same method
				// and instance compare equal.
				if (m_target!=null) 
				{
					m_target.Modified-=new NavigatorStack.ModifiedHandler(OnUndostackModified);
				}
				m_target=value;
				backward.Navigator=value;
				forward.Navigator=value;
				if (m_target!=null) 
				{
					m_target.Modified+=new NavigatorStack.ModifiedHandler(OnUndostackModified);
					// Runs once right away so the enabled state matches the new stack before its
					// first change.
					OnUndostackModified(m_target,m_target.Current);
				}
			}
		}
		public void Initialize(ToolStripSplitButton toolBackward, ToolStripSplitButton toolForward, ToolStripDropDownButton toolFavourites, TreeView treeview)
		{
            CommandAgent.Main["Backward"].AddItem(toolBackward);
            CommandAgent.Main["Forward"].AddItem(toolForward);
            backward.SetButton(toolBackward);
            forward.SetButton(toolForward);
            favourites.SetButton(toolFavourites, treeview);
        }

		/// <summary>As Initialize, and follows the history of the given navigation governor.</summary>
		public void Initialize(ToolStripSplitButton toolBackward, ToolStripSplitButton toolForward, ToolStripDropDownButton toolFavourites, TreeView treeview, Evdavik.Commands.FavHistNav.NavigationGovernor governor)
		{
			Initialize(toolBackward, toolForward, toolFavourites, treeview);
			// A null governor leaves the agent with no stack and detaches it from any earlier one.
			Navigator = governor?.UndoStack;
		}

		private void OnUndostackModified(NavigatorStack nav, INavigateTarget newnode)
		{
			// Called on every stack change, so both buttons update together.
			CommandAgent.Main["Backward"].Enabled=nav.CanBackward;
			CommandAgent.Main["Forward"].Enabled=nav.CanForward;
		}
	}
}
