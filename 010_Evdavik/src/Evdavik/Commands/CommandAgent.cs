/*
 * Connects named commands to the menu items and toolbar buttons that trigger them, so that one
 * handler and one enabled, visible or checked state drive every control of a command. The indexer
 * creates a CommandDescription for each command name on first use, ignoring case. AddItem wraps
 * each control in a CommandTool subclass, and setting Handler detaches the old click handler from
 * all wrapped controls before attaching the new one. The SetCommand overloads that take an
 * EmptyHandler route the call through a WrappedHandler. That wrapper hands exceptions to the
 * CommandException event and rethrows them unless a subscriber marks them handled. Controls and
 * handlers may be registered in either order.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using Evdavik.Commands.Properties;

namespace Evdavik.Commands
{
	/// <summary>
	/// Verkn?pfen eines vom User angestossenen Kommandos
	/// mit den in verschiedenen Lokationen (MainMenu und Toolbar)
	/// befindlichen Komponenten (MenuItem oder ToolBarButton).
	/// </summary>
	public class CommandAgent
	{
		/// <summary>
		/// Parameterless command body; SetCommand adapts it to EventHandler through WrappedHandler.
		/// </summary>
		public delegate void EmptyHandler();
		public delegate void ExceptionHandler(CommandExceptionArgs args);
		/// <summary>
		/// One instance is shared by all CommandException subscribers: any of them may set handled
		/// to true to stop the rethrow, and a later subscriber sees that value and can overwrite
		/// it.
		/// </summary>
		public class CommandExceptionArgs
		{
			public object sender;
			public Exception ex;
			public bool handled;
		}
		public event ExceptionHandler CommandException;
		/// <summary>
		/// Returns whether the exception was handled; with no subscriber it returns false, so the
		/// caller rethrows.
		/// </summary>
		protected bool OnCommandException(object sender, Exception ex)
		{
			if (CommandException == null)
			{
				return false;
			}

			CommandExceptionArgs args = new CommandExceptionArgs();
			args.ex = ex;
			args.handled = false;
			args.sender = sender;
			CommandException(args);
			return args.handled;
		}

		/// <summary>
		/// Adapts an EmptyHandler to the EventHandler signature the controls expect, and routes its
		/// exceptions through the owning agent.
		/// </summary>
		protected class WrappedHandler
		{
			private EmptyHandler m_handler;
			private CommandAgent m_agent;
			public WrappedHandler(EmptyHandler handler, CommandAgent agent)
			{
				m_handler = handler;
				m_agent = agent;
			}
			/// <summary>
			/// The sender is the control that fired, so CommandException subscribers can tell which
			/// item started the failing command.
			/// </summary>
			public void OnHandle(object sender, EventArgs e)
			{
				try
				{
					m_handler();
				}
				catch (Exception ex)
				{
					// With a null agent there is no handling step, and the exception is always
					// rethrown.
					if (m_agent != null && m_agent.OnCommandException(sender, ex))
					{
						return;
					}
					throw ex;
				}
			}
		}

		/// <summary>
		/// Uniform view of one control of a command, so CommandDescription can set state and swap
		/// handlers without knowing the control type.
		/// </summary>
		public abstract class CommandTool
		{
			public abstract bool Enabled
			{
				get;
				set;
			}
			public abstract bool Visible
			{
				get;
				set;
			}
			public abstract bool Checked
			{
				get;
				set;
			}
			/// <summary>
			/// In the ToolStrip and MenuItem subclasses, attaching a non-null handler also enables
			/// the control, and removing one disables it.
			/// </summary>
			protected internal abstract void AddHandler(EventHandler handler);
			protected internal abstract void RemoveHandler(EventHandler handler);
		}

#region EventHandler Wrapper
		public class ToolStripItemTool : CommandTool
		{
			protected ToolStripItem m_item;
			public ToolStripItemTool(ToolStripItem item)
			{
				m_item = item;
			}
			public override bool Enabled
			{
				get { return m_item.Enabled; }
				set { m_item.Enabled = value; }
			}
			public override bool Visible
			{
				get { return m_item.Visible; }
				set { m_item.Visible = value; }
			}
			/// <summary>
			/// Only menu items and buttons have a settable check state; for other item types the
			/// getter falls back to Pressed and the setter does nothing.
			/// </summary>
			public override bool Checked
			{
				get
				{
					if (m_item is ToolStripMenuItem)
					{
						return (m_item as ToolStripMenuItem).Checked;
					}
					if (m_item is ToolStripButton)
					{
						return (m_item as ToolStripButton).Checked;
					}
					return m_item.Pressed;
				}
				set
				{
					if (m_item is ToolStripMenuItem)
					{
						(m_item as ToolStripMenuItem).Checked = value;
					}
					if (m_item is ToolStripButton)
					{
						(m_item as ToolStripButton).Checked = value;
					}
				}
			}
			/// <summary>
			/// The item ends up enabled exactly when a handler is given, so a command without a
			/// handler shows as disabled.
			/// </summary>
			protected internal override void AddHandler(EventHandler handler)
			{
				m_item.Enabled = (handler != null);
				if (handler != null)
				{
					m_item.Click += handler;
				}
			}
			/// <summary>
			/// Disables the item even when no handler was attached.
			/// </summary>
			protected internal override void RemoveHandler(EventHandler handler)
			{
				if (handler != null)
				{
					m_item.Click -= handler;
				}
				m_item.Enabled = false;
			}
		}

		/// <summary>
		/// Subscribes to ButtonClick instead of Click, so only the button part of a split button
		/// runs the command and the drop-down arrow does not; the wrapped item must be a
		/// ToolStripSplitButton.
		/// </summary>
		public class ToolStripSplitButtonTool : ToolStripItemTool
		{
			public ToolStripSplitButtonTool(ToolStripItem item)
				: base(item)
			{
			}
			protected internal override void AddHandler(EventHandler handler)
			{
				m_item.Enabled = (handler != null);
				if (handler != null)
				{
					(m_item as ToolStripSplitButton).ButtonClick += handler;
				}
			}
			protected internal override void RemoveHandler(EventHandler handler)
			{
				if (handler != null)
				{
					(m_item as ToolStripSplitButton).ButtonClick -= handler;
				}
				m_item.Enabled = false;
			}
		}

		/// <summary>
		/// Same contract as ToolStripItemTool, for a classic MainMenu MenuItem.
		/// </summary>
		public class MenuItemTool : CommandTool
		{
			protected MenuItem m_item;
			public MenuItemTool(MenuItem item)
			{
				m_item = item;
			}
			public override bool Enabled
			{
				get { return m_item.Enabled; }
				set { m_item.Enabled = value; }
			}
			public override bool Visible
			{
				get { return m_item.Visible; }
				set { m_item.Visible = value; }
			}
			public override bool Checked
			{
				get { return m_item.Checked; }
				set { m_item.Checked = value; }
			}
			protected internal override void AddHandler(EventHandler handler)
			{
				m_item.Enabled = (handler != null);
				if (handler != null)
				{
					m_item.Click += handler;
				}
			}
			protected internal override void RemoveHandler(EventHandler handler)
			{
				if (handler != null)
				{
					m_item.Click -= handler;
				}
				m_item.Enabled = false;
			}
		}
		/// <summary>
		/// A classic ToolBar raises ButtonClick on the toolbar, not on the button, so each tool
		/// subscribes to the toolbar and filters for its own button. It stores one handler and
		/// leaves Enabled unchanged when handlers change.
		/// </summary>
		public class ToolBarButtonTool : CommandTool
		{
			protected ToolBarButton m_item;
			protected ToolBar m_toolbar;
			private EventHandler m_handler;
			public ToolBarButtonTool(ToolBarButton item, ToolBar toolbar)
			{
				m_item = item;
				toolbar.ButtonClick += new ToolBarButtonClickEventHandler(OnButtonClick);
			}
			public override bool Enabled
			{
				get { return m_item.Enabled; }
				set { m_item.Enabled = value; }
			}
			public override bool Visible
			{
				get { return m_item.Visible; }
				set { m_item.Visible = value; }
			}
			public override bool Checked
			{
				get { return m_item.Pushed; }
				set { m_item.Pushed = value; }
			}
			protected internal override void AddHandler(EventHandler handler)
			{
				m_handler = handler;
			}
			protected internal override void RemoveHandler(EventHandler handler)
			{
				// Clears the stored handler whatever the argument is, because this tool holds at
				// most one handler.
				m_handler = null;
			}
			private void OnButtonClick(object sender, ToolBarButtonClickEventArgs e)
			{
				if (m_handler != null && e.Button == m_item)
				{
					// The clicked button is passed as sender, just as the Click-based tools pass
					// their item.
					m_handler(e.Button, EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// State of one named command: its handler, its wrapped controls, and the enabled and
		/// checked values that are pushed to all of them.
		/// </summary>
		public class CommandDescription
		{
			protected List<CommandTool> items;
			public int Image
			{
				get { return image; }
				set { image = value; }
			}
			/// <summary>
			/// Defaults to -1 when no image index is given.
			/// </summary>
			private int image = -1;
			protected EventHandler m_handler;
			protected bool m_check = false;
			protected bool m_enabled = true;
			protected string m_name;

			/// <summary>
			/// Holds an object for the lifetime of the command; Menu stores the LinkItemHandler of
			/// a link entry here.
			/// </summary>
			public object keep = null;

			public CommandDescription(string name, EventHandler handler)
			{
				items = new List<CommandTool>(1);
				m_name = name;
				m_handler = handler;
			}
			public CommandDescription(string name, EventHandler handler, int image)
				: this(name, handler)
			{
				this.image = image;
			}

			#region static
			/// <summary>
			/// Static variants of the handler logic for a raw ToolStripItem: they choose
			/// ButtonClick for split buttons and Click for everything else, and enable or disable
			/// the item like the tool classes do.
			/// </summary>
			protected static void AddHandler(ToolStripItem item, EventHandler handler)
			{
				item.Enabled = (handler != null);
				if (handler != null)
				{
					if (item is ToolStripSplitButton)
					{
						(item as ToolStripSplitButton).ButtonClick += handler;
						return;
					}
					item.Click += handler;
				}
			}
			protected static void RemoveHandler(ToolStripItem item, EventHandler handler)
			{
				if (handler != null)
				{
					if (item is ToolStripSplitButton)
					{
						(item as ToolStripSplitButton).ButtonClick -= handler;
					}
					else
					{
						item.Click -= handler;
					}
				}
				item.Enabled = false;
			}
			#endregion
			public void AddItem(ToolStripItem item)
			{
				// Default icons only fill an empty Image, so an icon set in the designer wins. The
				// switches compare m_name case-sensitively while the command dictionary ignores
				// case: a command first created as "fileopen" shares its entry with "FileOpen" but
				// gets no icon or shortcut.
				if(item.Image == null)
				{
					switch (m_name)
					{
						case "FileOpen": item.Image = Resources.openHS; break;
						case "FileNew": item.Image = Resources.NewDocumentHS; break;
						case "FileSave": item.Image = Resources.saveHS; break;
						case "FilePrint": item.Image = Resources.PrintHS; break;
						case "FilePrintPreview": item.Image = Resources.PrintPreviewHS; break;
						case "FilePageSetup": item.Image = Resources.PrintSetupHS; break;
						case "EditCopy": item.Image = Resources.CopyHS; break;
						case "EditPaste": item.Image = Resources.PasteHS; break;
						case "EditCut": item.Image = Resources.CutHS; break;
						case "EditNotes": item.Image = Resources.EditInformationHS; break;
						case "EditUndo": item.Image = Resources.Edit_UndoHS; break;
						case "EditRedo": item.Image = Resources.Edit_RedoHS; break;
						case "HelpContents": item.Image = Resources.Help; break;
					}
				}
				// Shortcuts are assigned only to menu items; other ToolStrip items get at most the
				// icon.
				var menu = item as ToolStripMenuItem;
				if (menu != null)
				{
					switch (m_name)
					{
						case "FileOpen":
							menu.ShortcutKeyDisplayString = "Strg-O";
							menu.ShortcutKeys = Keys.O | Keys.Control;
							break;
						case "FileNew":
							menu.ShortcutKeyDisplayString = "Strg-N";
							menu.ShortcutKeys = Keys.N | Keys.Control;
							break;
						case "FileSave":
							menu.ShortcutKeyDisplayString = "Strg-S";
							menu.ShortcutKeys = Keys.S | Keys.Control;
							break;
						// Copy uses Ctrl+Shift+C, while cut and paste use plain Ctrl combinations.
						case "EditCopy":
							menu.ShortcutKeyDisplayString = "Strg-Shift-C";
							menu.ShortcutKeys = Keys.C | Keys.Shift | Keys.Control;
							break;
						case "EditCut":
							menu.ShortcutKeyDisplayString = "Strg-X";
							menu.ShortcutKeys = Keys.X | Keys.Control;
							break;
						case "EditPaste":
							menu.ShortcutKeyDisplayString = "Strg-V";
							menu.ShortcutKeys = Keys.V | Keys.Control;
							break;
						case "FilePrint":
							menu.ShortcutKeyDisplayString = "Strg-P";
							menu.ShortcutKeys = Keys.P | Keys.Control;
							break;
					}
				}
				// Split buttons need the ButtonClick-based wrapper; every other ToolStripItem
				// reacts to Click.
				var splitButton = item as ToolStripSplitButton;
				if (splitButton != null)
				{
					AddItemTool(new ToolStripSplitButtonTool(item));
				}
				else
				{
					AddItemTool(new ToolStripItemTool(item));
				}
			}
			/// <summary>
			/// The current handler is attached at once, so items added after SetCommand work
			/// immediately; items added after the command was disabled are disabled too.
			/// </summary>
			protected void AddItemTool(CommandTool cmd)
			{
				cmd.AddHandler(m_handler);
				if (!m_enabled) cmd.Enabled = false;
				items.Add(cmd);
			}
			public void AddItem(MenuItem item)
			{
				AddItemTool(new MenuItemTool(item));
			}
			public void AddItem(ToolBarButton item, ToolBar toolbar)
			{
				AddItemTool(new ToolBarButtonTool(item, toolbar));
			}
			/// <summary>
			/// Setting it first detaches the old handler from every item and then attaches the new
			/// one, so no control fires both. A null value leaves the ToolStrip and MenuItem
			/// controls disabled.
			/// </summary>
			public EventHandler Handler
			{
				get { return m_handler; }
				set
				{
					foreach (CommandTool item in items)
					{
						item.RemoveHandler(m_handler);
					}
					m_handler = value;
					foreach (CommandTool item in items)
					{
						item.AddHandler(m_handler);
					}
				}
			}
			public bool Enabled
			{
				set
				{
					m_enabled = value;
					foreach (CommandTool item in items)
					{
						item.Enabled = value;
					}
				}
			}
			/// <summary>
			/// Unlike Enabled, visibility is not stored, so it only reaches items already added.
			/// </summary>
			public bool Visible
			{
				set
				{
					foreach (CommandTool item in items)
					{
						item.Visible = value;
					}
				}
			}
			/// <summary>
			/// The stored value answers the getter; items added later are not set to it.
			/// </summary>
			public bool Check
			{
				get { return m_check; }
				set
				{
					m_check = value;
					foreach (CommandTool item in items)
					{
						item.Checked = value;
					}
				}
			}
		}

		#region Singleton-Pattern
		/// <summary>
		/// Any number of agents can be created; Main just shares one instance, created on first
		/// access.
		/// </summary>
		public CommandAgent()
		{
			// Command names match case-insensitively, so "FileSave" and "filesave" name the same
			// description.
			m_cd = new Dictionary<string, CommandDescription>(StringComparer.InvariantCultureIgnoreCase);
			m_handler = new List<WrappedHandler>();
		}
		public static CommandAgent Main
		{
			get
			{
				if (m_instance == null)
				{
					m_instance = new CommandAgent();
				}
				return m_instance;
			}
		}
		private static CommandAgent m_instance;
		#endregion

		/// <summary>
		/// Setzt einen Event-Handler.
		/// Symbol und Accelerators werden wenn vorhanden von den Componenten
		/// in MainMenu und ToolBar ?bernommen.
		/// </summary>
		/// <param name="command">Der Name des Kommandos.</param>
		/// <param name="e">Der GUI-freie Handler.</param>
		public void SetCommand(string command, EventHandler e)
		{
			this[command].Handler = e;
		}
		public void SetCommand(string command, EventHandler e, int image)
		{
			CommandDescription d = this[command];
			d.Handler = e;
			d.Image = image;
		}
		/// <summary>
		/// Wraps the body so its exceptions reach CommandException, then registers it like an
		/// ordinary EventHandler, which also enables all ToolStrip and MenuItem controls already
		/// added.
		/// </summary>
		public void SetCommand(string command, EmptyHandler e)
		{
			WrappedHandler wrap = new WrappedHandler(e, this);
			m_handler.Add(wrap);
			SetCommand(command, new EventHandler(wrap.OnHandle));
		}
		public void SetCommand(string command, EmptyHandler e, int image)
		{
			WrappedHandler wrap = new WrappedHandler(e, this);
			m_handler.Add(wrap);
			SetCommand(command, new EventHandler(wrap.OnHandle), image);
		}
		protected List<WrappedHandler> m_handler;

		/// <summary>
		/// Liefert die Kommando-Beschreibung.
		/// </summary>
		public  CommandDescription this[string command]
		{
			// Never returns null: an unknown name gets a new description with no handler. Controls
			// can therefore be added before SetCommand, and commands can be set before any control
			// exists.
			get
			{
				if (!m_cd.ContainsKey(command))
				{
					m_cd.Add(command, new CommandDescription(command, null));
				}
				return m_cd[command];
			}
		}
		protected Dictionary<string, CommandDescription> m_cd;
#endregion
	}
}
