/*
 * Maps case-insensitive command names to CommandDescription objects, each holding one event
 * handler and the UI items bound to it. The indexer creates an empty description the first time a
 * name is read, so items and handlers can be registered in either order. AddItem wires the current
 * handler into the new item, and setting Handler unwires the old handler from every bound item and
 * wires the new one. Parameterless handlers are wrapped so that their exceptions go to
 * CommandException first and are thrown again only if not marked handled. Main is a shared
 * instance created on first access.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using Properties = Evdavik.BasicApp.Properties;

namespace Evdavik.Commands
{
  /// <summary>
  /// Class managing commands.
  /// 
  /// A menuitem is described by command name. The command is triggered
  /// by executing all registered event handlers.
  /// 
  /// If no handler was registered to a command, the command does not trigger
  /// and the ui items assigned with the commands are disabled.
  /// </summary>
  public class CommandAgent
  {
    public delegate void EmptyHandler();

    /// <summary>
    /// A CommandException subscriber sets handled to true to stop the exception from being thrown
    /// again.
    /// </summary>
    public class CommandExceptionArgs
    {
      public object sender;
      public Exception ex;
      public bool handled;
    }

    public delegate void ExceptionHandler(CommandExceptionArgs args);
    public event ExceptionHandler CommandException;

    /// <summary>
    /// Returns false when there are no subscribers. All subscribers share one args object, and the
    /// value of handled left after the last one runs is what counts.
    /// </summary>
    protected bool OnCommandException(object sender, Exception ex)
    {
      if (CommandException == null)
        return false;

      CommandExceptionArgs args = new CommandExceptionArgs();
      args.ex = ex;
      args.handled = false;
      args.sender = sender;

      CommandException(args);

      return args.handled;
    }

    public CommandAgent()
    {
      // "filesave" and "FileSave" share one description. Its stored name is the spelling used on
      // first access, and AddItem's default images and shortcuts match that name case-sensitively.
      m_cd = new Dictionary<string, CommandDescription>(StringComparer.InvariantCultureIgnoreCase);
      // Each EmptyHandler overload adds one wrapper here, and nothing in this class removes them.
      m_handler = new List<WrappedHandler>();
    }

    /// <summary>
    /// Replaces the handler on every bound item and keeps the stored image index.
    /// </summary>
    public void SetCommand(string command, EventHandler e) => this[command].Handler = e;

    public void SetCommand(string command, EventHandler e, int image)
    {
      {
        var x = this[command];

        x.Handler = e;
        x.Image = image;
      }
    }

    /// <summary>
    /// The wrapper routes exceptions to this agent's CommandException event.
    /// </summary>
    public void SetCommand(string command, EmptyHandler e)
    {
      {
        WrappedHandler h = new WrappedHandler(e, this);
        m_handler.Add(h);
        SetCommand(command, h.OnHandle);
      }
    }

    public void SetCommand(string command, EmptyHandler e, int image)
    {
      {
        WrappedHandler h = new WrappedHandler(e, this);
        m_handler.Add(h);
        SetCommand(command, h.OnHandle, image);
      }
    }

    protected class WrappedHandler
    {
      EmptyHandler m_handler;
      CommandAgent m_agent;

      public WrappedHandler(EmptyHandler handler, CommandAgent agent)
      {
        m_handler = handler;
        m_agent = agent;
      }

      public void OnHandle(object sender, EventArgs e)
      {
        try
        {
          m_handler();
        }
        catch(Exception ex)
        {
          // With no agent, or when no subscriber marks the exception handled, it is thrown again
          // to the caller of the click event.
          if(m_agent != null && m_agent.OnCommandException(sender, ex))
            return;

          throw ex;
        }
      }
    }

    /// <summary>
    /// Adapter that lets CommandDescription treat tool strip items, legacy menu items and toolbar
    /// buttons the same way.
    /// </summary>
    public abstract class CommandTool
    {
      public abstract bool Enabled { get; set; }
      public abstract bool Visible { get; set; }
      public abstract bool Checked { get; set; }

      protected internal abstract void AddHandler(EventHandler handler);
      protected internal abstract void RemoveHandler(EventHandler handler);
    }
    public class ToolStripItemTool : CommandTool
    {
      protected ToolStripItem m_item;

      public ToolStripItemTool(ToolStripItem item) => m_item = item;

      public override bool Enabled { get => m_item.Enabled; set => m_item.Enabled = value; }

      public override bool Visible { get => m_item.Visible; set => m_item.Visible = value; }

      /// <summary>
      /// Menu items and buttons report Checked and other items report Pressed. Setting the value
      /// affects only menu items and buttons; other items ignore it.
      /// </summary>
      public override bool Checked { get => m_item is ToolStripMenuItem ? ((ToolStripMenuItem)m_item).Checked : m_item is ToolStripButton ? ((ToolStripButton)m_item).Checked : m_item.Pressed; set { if (m_item is ToolStripMenuItem) ((ToolStripMenuItem)m_item).Checked = value; if (m_item is ToolStripButton) ((ToolStripButton)m_item).Checked = value; } }

      /// <summary>
      /// The item is enabled exactly when a handler is given, so a null handler disables it.
      /// </summary>
      protected internal override void AddHandler(EventHandler handler)
      {
        m_item.Enabled = handler != null;

        if (handler != null)
          m_item.Click += handler;
      }
      /// <summary>
      /// Always leaves the item disabled; the Handler setter relies on the AddHandler that follows
      /// to enable it again.
      /// </summary>
      protected internal override void RemoveHandler(EventHandler handler)
      {
        if (handler != null)
          m_item.Click -= handler;

        m_item.Enabled = false;
      }
    }
    /// <summary>
    /// Hooks ButtonClick, which fires for the main part of the split button only, so the arrow
    /// still opens the drop-down without running the command.
    /// </summary>
    public class ToolStripSplitButtonTool : ToolStripItemTool
    {
      public ToolStripSplitButtonTool(ToolStripItem item) : base(item) {}

      protected internal override void AddHandler(EventHandler handler) 
      {
        m_item.Enabled = handler != null;

        if (handler != null)
          (m_item as ToolStripSplitButton).ButtonClick += handler;
      }
      protected internal override void RemoveHandler(EventHandler handler)
      {
        if (handler != null)
          (m_item as ToolStripSplitButton).ButtonClick -= handler;

        m_item.Enabled = false;
      }
    }


    /// <summary>
    /// Implementation of the CommandTool interface for menu items
    /// </summary>
    public class MenuItemTool : CommandTool
    {
      protected MenuItem m_item;

      public MenuItemTool(MenuItem item) => m_item = item;

      public override bool Enabled{get => m_item.Enabled;set=>m_item.Enabled = value;}
      public override bool Visible { get => m_item.Visible; set => m_item.Visible = value; }
      public override bool Checked { get => m_item.Checked; set => m_item.Checked = value; }

      protected internal override void AddHandler(EventHandler handler)
      {
        m_item.Enabled = handler != null;

        if (handler != null)
          m_item.Click += handler;
      }
      protected internal override void RemoveHandler(EventHandler handler)
      {
        if(handler != null)
          m_item.Click -= handler;

        m_item.Enabled = false;
      }
    }

    /// <summary>
    /// Implementation of the CommandTool interface for tool bar buttons
    /// </summary>
    public class ToolBarButtonTool : CommandTool
    {
      protected ToolBarButton m_item;
      protected ToolBar m_toolbar;

      private EventHandler m_handler;

      /// <summary>
      /// The toolbar's ButtonClick fires for every button, so each tool subscribes and filters by
      /// button in OnButtonClick.
      /// </summary>
      public ToolBarButtonTool(ToolBarButton item, ToolBar toolbar) 
      {
        m_item = item;
        toolbar.ButtonClick += new ToolBarButtonClickEventHandler(OnButtonClick); 
      }

      public override bool Enabled{get=>m_item.Enabled;set=>m_item.Enabled = value;}
      public override bool Visible { get => m_item.Visible; set => m_item.Visible = value; }
      public override bool Checked { get => m_item.Pushed; set => m_item.Pushed = value; }

      /// <summary>
      /// Unlike the other tools, this only stores the handler and leaves the button's Enabled
      /// unchanged.
      /// </summary>
      protected internal override void AddHandler(EventHandler handler) => m_handler = handler;

      protected internal override void RemoveHandler(EventHandler handler) => m_handler = null;

      private void OnButtonClick(Object sender, ToolBarButtonClickEventArgs e)
      {
        // Passes the clicked button as sender and EventArgs.Empty as arguments.
        if(m_handler != null && e.Button == m_item)
          m_handler(e.Button, EventArgs.Empty);
      }
    }

    /// <summary>
    /// One per command name. It keeps the handler and the tools so that a handler change reaches
    /// every item bound so far.
    /// </summary>
    public class CommandDescription
    {
      protected List<CommandTool> items = new List<CommandTool>(1);
      private int image = -1;
      protected EventHandler m_handler;
      protected bool m_check = false;
      protected string m_name;
      public object keep; //keeps objects belonging to the command alive, e.g. a LinkItemHandler

      public int Image { get => image;set => image=value; }

      public CommandDescription(string name, EventHandler handler)
      {
        m_name = name;
        m_handler = handler;
      }

      public CommandDescription(string name, EventHandler handler, int image)
        : this(name, handler)
      { this.image = image; }

      protected static void AddHandler(ToolStripItem item, EventHandler handler)
      {
        item.Enabled = handler != null;

        if(handler != null)
        {
          ToolStripSplitButton b = item as ToolStripSplitButton;
          if (b != null)
          {
            b.ButtonClick += handler;
          }
          else
          {
            item.Click += handler;
          }
        }
      }
      protected static void RemoveHandler(ToolStripItem item, EventHandler handler)
      {
        if (handler != null)
        {
          ToolStripSplitButton b = item as ToolStripSplitButton;
          if (b != null)
          {
            b.ButtonClick -= handler;
          }
          else
          {
            item.Click -= handler;
          }
        }

         item.Enabled = false;
      }

      /// <summary>
      /// A default image is set only when the item has none, and menu items also get shortcut keys,
      /// both chosen by the exact stored name. The item is then wired to the current handler, so an
      /// item added before any handler stays disabled until Handler is set.
      /// </summary>
      public void AddItem(ToolStripItem item)
      {
        if(item.Image == null)
        {
          switch(m_name)
          {
            case "FileNew": item.Image = Properties.Resources.NewDocumentHS; break;

            case "FileOpen": item.Image = Properties.Resources.openHS; break;

            case "FileSave": item.Image = Properties.Resources.saveHS; break;

            case "EditCut": item.Image = Properties.Resources.CutHS; break;

            case "EditCopy": item.Image = Properties.Resources.CopyHS; break;

            case "EditPaste":item.Image = Properties.Resources.PasteHS; break;
            
            case "EditNotes": item.Image = Properties.Resources.EditInformationHS; break;

            case "FilePrint": item.Image = Properties.Resources.PrintHS; break;
            
            case "FilePrintPreview": item.Image = Properties.Resources.PrintPreviewHS; break;

            case "FilePageSetup": item.Image = Properties.Resources.PrintSetupHS; break;
            
            case "HelpContents": item.Image = Properties.Resources.Help; break;

            case "EditUndo": item.Image = Properties.Resources.Edit_UndoHS; break;

            case "EditRedo": item.Image = Properties.Resources.Edit_RedoHS; break;
          }
        }

        ToolStripMenuItem x = item as ToolStripMenuItem;
        if (x != null)
        {
          switch (m_name)
          {
            case "FileNew":
              x.ShortcutKeys = (Keys.Control | Keys.N);
              x.ShortcutKeyDisplayString = "Strg-N"; break;

            case "FileOpen":
              x.ShortcutKeys = (Keys.Control | Keys.O);
              x.ShortcutKeyDisplayString = "Strg-O"; break;

            case "FileSave":
              x.ShortcutKeys = (Keys.Control | Keys.S);
              x.ShortcutKeyDisplayString = "Strg-S"; break;

            case "EditCopy":
              x.ShortcutKeys = (Keys.Control | Keys.Shift | Keys.C);
              x.ShortcutKeyDisplayString = "Strg-Shift-C"; break;

            case "EditCut":
              x.ShortcutKeys = Keys.Control | Keys.X;
              x.ShortcutKeyDisplayString = "Strg-X"; break;

            case "EditPaste":
              x.ShortcutKeys = Keys.Control | Keys.V;
              x.ShortcutKeyDisplayString = "Strg-V"; break;

            case "FilePrint":
              x.ShortcutKeys = Keys.Control | Keys.P;
              x.ShortcutKeyDisplayString = "Strg-P"; break;
          }
        }

        // Split buttons get the tool that hooks ButtonClick; all other items hook Click.
        if(item is ToolStripSplitButton)
          AddItemTool(new ToolStripSplitButtonTool(item));

        else
          AddItemTool(new ToolStripItemTool(item));
      }

      protected void AddItemTool(CommandTool cmd)
      {
        // The handler is wired before the tool is listed, and later Handler changes reach it
        // through items.
        cmd.AddHandler(m_handler);
        items.Add(cmd);
      }

      public void AddItem(MenuItem item) => AddItemTool(new MenuItemTool(item));

      public void AddItem(ToolBarButton item, ToolBar toolbar) => AddItemTool(new ToolBarButtonTool(item, toolbar));
      
      public EventHandler Handler
      { 
        get { return m_handler; }
        // Removing before adding keeps each item from running a handler twice. For example, set A,
        // add an item, then set B, and the item's click runs only B. Setting null disables
        // ToolStrip and MenuItem items.
        set
        {
          foreach(CommandTool it in items)
          {
            it.RemoveHandler(m_handler);
          }

          m_handler = value;

          foreach(CommandTool it in items)
          {
            it.AddHandler(m_handler);
          }
        }
      }

      /// <summary>
      /// These apply only to tools bound so far, and the next Handler change can override Enabled.
      /// </summary>
      public bool Enabled { set { foreach (CommandTool it in items) it.Enabled = value; } }
      public bool Visible { set { foreach (CommandTool it in items) it.Visible = value; } }

      public bool Check
      {
        get => m_check;
        // The stored value is pushed to tools bound so far; tools added later do not receive it.
        set
        {
          m_check = value;
          foreach(CommandTool it in items)
          {
            it.Checked = value;
          }
        }
      }
    }

    protected Dictionary<string, CommandDescription> m_cd;
    protected List<WrappedHandler> m_handler;

    public CommandDescription this[string command]
    {
      get
      {
        //if the command does not exist, add it
        if(!m_cd.ContainsKey(command))
          m_cd.Add(command, new CommandDescription(command, null));

        return m_cd[command];
      }
    }

    private static CommandAgent m_instance;
    /// <summary>
    /// Created on first access and returned on every later access.
    /// </summary>
    public static CommandAgent Main
    {
      get
      {
        if (m_instance == null)
          m_instance = new CommandAgent();

        return m_instance;
      }
    }
  }
}
