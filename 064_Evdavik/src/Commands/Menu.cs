/*
 * Describes a menu tree read by XML serialization, with name, command and label attributes and
 * nested Menu elements. It builds ToolStrip items from that tree recursively and binds each one to
 * a CommandAgent command. A command containing "://" is treated as a link: it gets its own
 * GUID-named command whose handler is a LinkItemHandler.
 */
using Evdavik.BasicApp;
using Evdavik.Commands;
using Evdavik.Documents;
using Evdavik.Infrastructure;
using Evdavik.Infrastructure.Attributes;
using System;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace Evdavik.Commands
{
  [ConfigFile("MainMenu", "Menu", typeof(Menu))]
  [System.Diagnostics.DebuggerDisplay("Menu {name} {command} {label}")]
  public class Menu
  {
    [XmlAttribute]
    public string name { get; set; }

    [XmlAttribute]
    public string command { get; set; }

    [XmlAttribute]
    public string label { get; set; }

    [XmlElement("Menu")]
    public Menu[] childs;


    /// <summary>
    /// A label or name of "-" gives a separator. An item with no command is left unbound and has no
    /// handler, and each child is built by the same method.
    /// </summary>
    public ToolStripItem CreateMenuItem(CommandAgent agent)
    {
      if (label == "-" || name == "-")
        return new ToolStripSeparator();

      ToolStripMenuItem mi = new ToolStripMenuItem();

      if (!string.IsNullOrEmpty(command))
        if (command.Contains("://"))
        {
          // A fresh name per item means two items with the same link never share a description.
          string n = Guid.NewGuid().ToString();
          LinkItemHandler lih = new LinkItemHandler(command);
          // Adding before setting Handler leaves the item disabled at first; setting Handler then
          // enables it.
          agent[n].AddItem(mi);
          agent[n].Handler = lih.OnClick;

          agent[n].keep = lih; //because label, title etc. aren't references, we need to keep the LinkItemHandler here, else garbage collector kills it
        }
        else
          agent[command].AddItem(mi);

      // Name and Text are set after binding, so AddItem picks default images from the command
      // name, not from this item.
      mi.Name = name;
      mi.Text = label;

      if(childs != null)
      {
        foreach(Menu it in childs)
        {
          mi.DropDownItems.Add(it.CreateMenuItem(agent));
        }
      }

      return mi;
    }
  }
}
