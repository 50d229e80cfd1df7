/*
 * Describes the menu tree read from XML and builds ToolStrip items from it recursively,
 * registering each entry that has a command with a CommandAgent.
 */
using System;
using Evdavik.Infrastructure.Attributes;
using System.Xml.Serialization;
using System.Windows.Forms;

namespace Evdavik.Commands
{
	[ConfigFile("MainMenu","Menu",typeof(Menu))]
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
		
		public ToolStripItem CreateMenuItem(CommandAgent agent)
		{
			if (label == "-" || name == "-")
			{
				return new ToolStripSeparator();
			}
			ToolStripMenuItem item = new ToolStripMenuItem();
			if (!String.IsNullOrEmpty(command))
			{
				// Commands containing "://" are links. Each one gets its own command under a new
				// GUID name, so equal links never share an entry, and its handler is attached at
				// once.
				if (command.Contains("://"))
				{
					String command2 = Guid.NewGuid().ToString();
					LinkItemHandler handler = new LinkItemHandler(command);
					agent[command2].AddItem(item);
					agent[command2].Handler = handler.OnClick;
					agent[command2].keep = handler;
				}
				else
				{
					// The item stays disabled until SetCommand supplies a handler for this name.
					agent[command].AddItem(item);
				}
			}
			item.Name = name;
			item.Text = label;
			if (childs != null)
			{
				foreach(var menu in childs)
				{
					item.DropDownItems.Add(menu.CreateMenuItem(agent));
				}
			}
			return item;
		}

	}
}
