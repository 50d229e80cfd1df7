/*
 * Hosts a single client control in a ToolStripDropDown attached to a tool strip drop-down item,
 * and re-raises the item's opening and closed events as this object's own events. SetButton must
 * run first: it creates the drop-down, lets a subclass build the client through CreateClient, and
 * wraps that client in a ToolStripControlHost. Subclasses then use m_client to read and write the
 * control's state.
 */
using System;
using System.Windows.Forms;

namespace Evdavik.Basics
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

    public virtual void SetButton(ToolStripDropDownItem tool, Control client)
    {
      // Each call builds a new drop-down, so calling again replaces the previous one on the item.
      m_drop = new ToolStripDropDown();
      
      m_tool = tool;
      m_tool.DropDown = m_drop;
      m_tool.DropDown.Padding = Padding.Empty;
      m_tool.AutoToolTip = false;
      
      m_client = client;
      // This must run before the host is built because the host wraps whatever m_client holds
      // afterwards. The subclasses here replace the passed client with their own.
      CreateClient();

      ToolStripControlHost n = new ToolStripControlHost(m_client);
      n.Margin = Padding.Empty;
      m_tool.DropDownItems.Add(n);

      // Removing first means a repeated SetButton on the same item does not subscribe the handlers
      // twice.
      m_tool.DropDownOpening -= new EventHandler(OnDropDownOpening);
      m_tool.DropDownClosed -= new EventHandler(OnDropDownClosed);
      m_tool.DropDownOpening += new EventHandler(OnDropDownOpening);
      m_tool.DropDownClosed += new EventHandler(OnDropDownClosed);
    }

    protected virtual void CreateClient() {}

    /// <summary>
    /// Re-raised with this object as sender instead of the tool item.
    /// </summary>
    protected virtual void OnDropDownOpening(Object sender, EventArgs e)
    {
      DropDownOpening?.Invoke(this, e);
    }

    protected virtual void OnDropDownClosed(Object sender, EventArgs e)
    {
      DropDownClosed?.Invoke(this, e);
    }
  }
}
