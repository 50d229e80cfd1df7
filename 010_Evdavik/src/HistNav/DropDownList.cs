/*
 * Base for history drop-downs on a split button. Subclasses supply the entries, the single-step
 * action and how a chosen index maps to a navigation. The list is rebuilt from GetItems on every
 * opening, and Navigator must be set before the button or the list is used.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace HistNav
{
	public abstract class DropDownList
	{
		ToolStripSplitButton m_tool;
		ToolStripDropDown m_drop;
		ListBox m_listbox;
		protected NavigatorStack m_target;
		
		public void SetButton(ToolStripSplitButton tool)
		{
			m_drop=new ToolStripDropDown();
			m_tool=tool;
			m_tool.DropDown=m_drop;
			m_tool.DropDown.Padding = Padding.Empty;
			m_tool.AutoToolTip=false;
			m_listbox=new ListBox();
			m_listbox.IntegralHeight=false;
			m_listbox.Width=100;
			m_listbox.SelectionMode=SelectionMode.One;
			m_listbox.Click+=new EventHandler(OnListClick);
			ToolStripControlHost host=new ToolStripControlHost(m_listbox);
			host.Margin=Padding.Empty;
			m_tool.DropDownItems.Add(host);
			m_tool.DropDownOpening+=new EventHandler(DropDownOpening);
		}
		private void DropDownOpening(object sender, EventArgs e)
		{
			// SetButton placed the list box host as the only drop-down item, so index 0 is always
			// that host.
			ListBox lb=(ListBox)((ToolStripControlHost)((ToolStripSplitButton)sender).DropDownItems[0]).Control;
			lb.BeginUpdate();
			lb.Items.Clear();
			lb.Items.AddRange(GetItems());
			lb.EndUpdate();
		}
		public void OnButtonClick(object sender, EventArgs e)
		{
			ButtonClick();
		}
		public NavigatorStack Navigator
		{
			get
			{
				return m_target;
			}
			set
			{
				m_target=value;
			}
		}
		private void OnListClick(object sender, EventArgs e)
		{
			int n=((ListBox)sender).SelectedIndex;
			// SelectedIndex is -1 when the click hit no entry; the drop-down still closes.
			if (n>=0) 
			{
				Select(n);
			}
			m_drop.Close();
		}
		protected abstract string [] GetItems();
		protected abstract void ButtonClick();
		protected abstract void Select(int n);
	}
}
