/*
 * Hosts a control inside the drop-down of a ToolStrip button and re-raises the opening and closing
 * events of that drop-down with this object as sender. SetButton builds the drop-down, lets
 * CreateClient set up m_client, and wraps that client in a ToolStripControlHost.
 */
using System;
using System.Windows.Forms;

namespace Evdavik.Commands
{
	public class DropDownControl
	{
		protected ToolStripDropDownItem m_tool;
		protected ToolStripDropDown m_drop;
		protected Control m_client;

		public event EventHandler DropDownOpening;
		public event EventHandler DropDownClosed;

		public void SetButton(ToolStripDropDownItem tool)
		{
			SetButton(tool, null);
		}
		/// <summary>
		/// Each call creates a new drop-down; the events are subscribed once per tool.
		/// </summary>
		public virtual void SetButton(ToolStripDropDownItem tool, Control client)
		{
			m_drop = new ToolStripDropDown();
			m_tool = tool;
			m_tool.DropDown = m_drop;
			m_tool.DropDown.Padding = Padding.Empty;
			m_tool.AutoToolTip = false;
			m_client = client;
			// Subclasses assign m_client here, replacing any client passed in; the base version
			// keeps the given one.
			CreateClient();
			ToolStripControlHost host = new ToolStripControlHost(m_client);
			host.Margin = Padding.Empty;
			m_tool.DropDownItems.Add(host);

			// Events
			m_tool.DropDownOpening -= OnDropDownOpening;
			m_tool.DropDownClosed -= OnDropDownClosed;
			m_tool.DropDownOpening += OnDropDownOpening;
			m_tool.DropDownClosed += OnDropDownClosed;
		}

		#region Client
		protected virtual void CreateClient()
		{
		}
		#endregion

		/// <summary>
		/// The sender seen by subscribers is this object, not the ToolStrip item.
		/// </summary>
		protected virtual void OnDropDownOpening(object sender, EventArgs e)
		{
			DropDownOpening?.Invoke(this, e);
		}

		protected virtual void OnDropDownClosed(object sender, EventArgs e)
		{
			DropDownClosed?.Invoke(this, e);
		}
	}
}
