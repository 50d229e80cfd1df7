namespace Evdavik.Undo
{
	using System;
	using System.Collections.Generic;
	using System.Windows.Forms;
	using System.Drawing;
	using System.Reflection;
	using System.ComponentModel;
	using Evdavik;
	using Evdavik.Commands;

	#region TargetedCommand
	/// <summary>
	/// command operates on target
	/// </summary>
	public abstract class TargetedCommand : Command
	{
		/// <summary>
		/// target object to receive command
		/// </summary>
		protected object m_target;

		/// <summary>
		/// constructor, target object required
		/// </summary>
		/// <param name="target"></param>
		protected TargetedCommand(object target)
		{
			m_target = target;
		}

		/// <summary>
		/// target object common to all commands
		/// </summary>
		public object Target
		{
			get { return m_target; }
		}

		public virtual bool InitFromExecuted()
		{
			// Subclasses that support recording after the fact must override this. The base
			// version always throws.
			throw new NotImplementedException("InitFromExecuted");
		}
	}
	#endregion

	#region ValueCommand
	/// <summary>
	/// Change an object property
	/// </summary>
	public class ValueCommand<ValueType> : TargetedCommand
	{
		/// <summary>
		/// value first time Execute is called
		/// </summary>
		protected ValueType m_newValue;

		/// <summary>
		/// last known value
		/// </summary>
		protected ValueType m_oldValue;

		/// <summary>
		/// member info (field or property)
		/// </summary>
		protected MemberInfo m_member;

		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="target"></param>
		/// <param name="property"></param>
		/// <param name="newValue"></param>
		/// <param name="param"></param>
		public ValueCommand(object target, string property, ValueType newValue, int param)
			: base(target)
		{
			if (target == null)
				throw new ArgumentNullException("target");

			m_newValue = newValue;
			// The first member with this name is used. Both fields and properties must be readable
			// and writable, because execute reads the member and every mode writes it.
			MemberInfo[] mis = target.GetType().GetMember(property);

			if (mis == null || mis.Length == 0)
				throw new MissingMemberException(string.Format("item {0} not found in type {1}", property, target.GetType().Name));

			m_member = mis[0];

			if (m_member == null)
				throw new MissingMemberException(string.Format("item {0} not found in type {1}", property, target.GetType().Name));

			if (m_member.MemberType != MemberTypes.Field && m_member.MemberType != MemberTypes.Property)
				throw new InvalidOperationException(string.Format("item {0} on type {1} is not a property or field", property, target.GetType().Name));

			if (m_member.MemberType == MemberTypes.Property)
			{
				PropertyInfo pi = (PropertyInfo)m_member;

				// A property must have both accessors. Execute reads the current value before
				// writing, and undo writes it back.
				if (!pi.CanWrite || !pi.CanRead)
					throw new InvalidOperationException(string.Format("item {0} on type {1} is not a read-write property", property, target.GetType().Name));
			}
		}

		/// <summary>
		/// constructor, with old and new values both known
		/// </summary>
		/// <param name="target"></param>
		/// <param name="property"></param>
		/// <param name="oldValue"></param>
		/// <param name="newValue"></param>
		/// <param name="param"></param>
		public ValueCommand(object target, string property, ValueType oldValue, ValueType newValue, int param)
			: this(target, property, newValue, param)
		{
			m_oldValue = oldValue;
			// The caller has already applied the change, so the record's first step will be undo.
			// The old value comes from the caller because reading the member now would only return
			// the new value.
			m_mode = commandmode.undo;		// already executed, so set next move to undo 
		}

		/// <summary>
		/// handle command
		/// </summary>
		/// <param name="mode"></param>
		/// <returns></returns>
		public override bool Execute(commandmode mode)
		{
			// The old value is read only on the first execute, just before the write. Redo skips
			// this read so that the value captured first is kept for later undos.
			if (mode == commandmode.execute)
			{
				if (m_member.MemberType == MemberTypes.Field)
				{
					FieldInfo fi = (FieldInfo)m_member;
					m_oldValue = (ValueType)fi.GetValue(Target);
				}
				else
				{
					PropertyInfo pi = (PropertyInfo)m_member;
					m_oldValue = (ValueType)pi.GetValue(Target, null);
				}
			}

			// Only undo writes the old value. Execute and redo both write the new value. Redo
			// therefore restores the value given at construction, not whatever the member held
			// afterwards.
			ValueType outvalue = (mode == commandmode.undo) ? m_oldValue : m_newValue;

			if (m_member.MemberType == MemberTypes.Field)
			{
				FieldInfo fi = (FieldInfo)m_member;
				fi.SetValue(m_target, outvalue);
			}
			else
			{
				PropertyInfo pi = (PropertyInfo)m_member;
				pi.SetValue(m_target, outvalue, null);
			}

			return true;
		}

		/// <summary>
		/// initialise old and new vals from current settings
		/// </summary>
		/// <returns></returns>
		public override bool InitFromExecuted()
		{
			if (m_member.MemberType == MemberTypes.Field)
			{
				FieldInfo fi = (FieldInfo)m_member;
				m_newValue = (ValueType)fi.GetValue(Target);
			}
			else
			{
				PropertyInfo pi = (PropertyInfo)m_member;
				m_newValue = (ValueType)pi.GetValue(Target, null);
			}

			// Reports whether the value actually changed, so a caller can drop a no-op edit. It
			// compares the old value with the value now held by the member.
			return !(m_oldValue.Equals(m_newValue));
		}
	}
	#endregion

	#region ObjectInsertCommand
	/// <summary>
	/// insert an object into a list 
	/// </summary>
	/// <typeparam name="T">type to be inserted</typeparam>
	public class ObjectInsertCommand<T> : Command
	{
		protected IUndoList<T> m_list;  // list to insert object to
		protected T m_pObject;			// inserted item
		protected T m_before;			// place to do the insertion
		
		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="target">target list</param>
		/// <param name="newobject">item to insert</param>
		/// <param name="insertbefore">item to insert in front of</param>
		public ObjectInsertCommand(IUndoList<T> target, T newobject, T insertbefore)
		{
			m_list = target;
			m_pObject = newobject;
			m_before = insertbefore;
		}

		/// <summary>
		/// handle command
		/// </summary>
		/// <param name="mode"></param>
		/// <returns></returns>
		public override bool Execute(commandmode mode)
		{
			// Redo inserts the same object before the same item as the first execute. Undo removes
			// that object.
			if (mode == commandmode.execute || mode == commandmode.redo)
				return m_list.Insert(m_pObject, m_before);

			// undo: delete insertion
			return m_list.Remove(m_pObject);
		}
	}
	#endregion

	#region ObjectDeleteCommand
	/// <summary>
	/// Delete an object from a list
	/// </summary>
	public class ObjectDeleteCommand<T> : Command
	{
		protected IUndoList<T> m_list;	// list to delete object from
		protected T m_pObject;			// deleted item
		protected int m_index;			// current index

		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="target">target list</param>
		/// <param name="deleteobject">object to delete</param>
		public ObjectDeleteCommand(IUndoList<T> target, T deleteobject)
		{
			m_list = target;
			m_pObject = deleteobject;
			m_index = -1;
		}

		/// <summary>
		/// handle command
		/// </summary>
		/// <param name="mode"></param>
		/// <returns></returns>
		public override bool Execute(commandmode mode)
		{
			// Execute and redo remove the object. Undo puts it back at the stored index.
			if (mode == commandmode.execute || mode == commandmode.redo)
			{
				m_index = m_list.IndexOf(m_pObject);
				return m_list.Remove(m_pObject);
			}

			// reinsert at stored index
			return m_list.InsertAt(m_index, m_pObject);
		}
	}
	#endregion

	#region Command
	/// <summary>
	/// Abstract class for commands that can be undone and redone 
	/// </summary>
	public abstract class Command
	{
		/// <summary>
		/// command mode enumeration
		/// </summary>
		public enum commandmode { execute, undo, redo };

		/// <summary>
		/// delegate for NotifyChange
		/// </summary>
		/// <param name="command"></param>
		public delegate void NotifyChangeDelegate(Command command);

		/// <summary>
		/// event handler for NotifyChange
		/// </summary>
		public event NotifyChangeDelegate NotifyChange;

		/// <summary>
		/// current mode for reentrancy
		/// </summary>
		protected commandmode m_mode;

		/// <summary>
		/// constructor
		/// </summary>
		public Command()
		{
			m_mode = commandmode.execute;
		}

		/// <summary>
		/// handle this command in the papropriate way
		/// </summary>
		/// <param name="mode">mode</param>
		/// <returns>true for success</returns>
		public abstract bool Execute(commandmode mode);

		/// <summary>
		/// send a NotifyChange 
		/// </summary>
		/// <param name="command"></param>
		public virtual void OnNotifyChange(Command command)
		{
			// Raises NotifyChange with the given command. Nothing happens when no handler is
			// attached.
			NotifyChange?.Invoke(command);
		}

		/// <summary>
		/// pass forward to receiver object as well. 
		/// Default behaviour is to not pass forward
		/// </summary>
		/// <returns></returns>
		public virtual bool PassToObject()
		{
			// Returns false unless a subclass overrides it.
			return false;
		}

		/// <summary>
		/// command mode
		/// </summary>
		public commandmode CommandMode { get { return m_mode; } }
	}
	#endregion

	#region CommandName
	/// <summary>
	/// a Command name thatis instance based. ie it takes args to make an instance specific name
	/// </summary>
	public class CommandName
	{
		private readonly string m_genericName;
		private readonly object m_arg1;
		private readonly object m_arg2;

		/// <summary>
		/// internal name to label hashtable
		/// </summary>
		public static Dictionary<string,string> NameToLabel = new Dictionary<string,string>(StringComparer.InvariantCultureIgnoreCase);

		/// <summary>
		/// constructor with one only internalname
		/// </summary>
		/// <param name="internalName">internal name</param>
		public CommandName(string internalName)
		{
			m_genericName = internalName;
		}

		/// <summary>
		/// construct with an argument, for when the lable needs elaboration
		/// </summary>
		/// <param name="internalName">internal name</param>
		/// <param name="arg1">argument one</param>
		public CommandName(string internalName, object arg1)
			: this(internalName)
		{
			m_arg1 = arg1;
		}

		/// <summary>
		/// construct with 2 arguments, for when the lable needs elaboration
		/// </summary>
		/// <param name="internalName">internal name</param>
		/// <param name="arg1">argument one</param>
		/// <param name="arg2">argument two</param>
		public CommandName(string internalName, object arg1, object arg2)
			: this(internalName, arg1)
		{
			m_arg2 = arg2;
		}

		/// <summary>
		/// get the label, elaborate if necessary
		/// </summary>
		public string Label
		{
			get
			{
				string result;

				// A registered label is used as a format string with the two arguments as {0} and
				// {1}. Unregistered names fall back to the raw name and arguments in angle
				// brackets. For example, name "Move" with arguments 3 and 4 gives "<Move34>". A
				// null argument formats as empty.
				if (NameToLabel.TryGetValue(m_genericName, out result))
					return string.Format(result, m_arg1, m_arg2);

				return string.Format("<{0}{1}{2}>", m_genericName, m_arg1, m_arg2);
			}
		}

		/// <summary>
		/// get the internal name
		/// </summary>
		public string InternalName { get { return m_genericName; } }
	}
	#endregion

	#region CommandRecord
	/// <summary>
	/// record of a command or commands that resulted in one user action. 
	/// 
	/// As far as the undo stack is concerned, it just does what it says to do :)
	/// </summary>
	public class CommandRecord
	{
		/// <summary>
		///  list of commands executed for this record
		/// </summary>
		protected List<Command> m_Commands;

		/// <summary>
		/// record name
		/// </summary>
		protected CommandName m_name;

		/// <summary>
		/// flag : was this CommandRecord executed before AddExecutedCommand or does it need to be on AddCommand
		/// </summary>
		protected int m_executed;

		/// <summary>
		/// Check if there is anything in the command list
		/// </summary>
		public bool IsEmpty { get { return m_Commands.Count == 0; } }

		/// <summary>
		/// command name
		/// </summary>
		public string Name { get { return m_name.InternalName; } }

		/// <summary>
		/// command label
		/// </summary>
		public string Label { get { return m_name.Label; } }

		/// <summary>
		/// constructor, with name
		/// </summary>
		/// <param name="name">command name/label for undo/redo list</param>
		public CommandRecord(string name)
		{
			m_name = new CommandName(name);
			m_executed = 0;
			m_Commands = new List<Command>();
		}

		/// <summary>
		/// constructor, with command name
		/// </summary>
		/// <param name="name">command name/label for undo/redo list</param>
		public CommandRecord(CommandName name)
		{
			m_name = name;
			m_executed = 0;
			m_Commands = new List<Command>();
		}

		/// <summary>
		/// constructor, with name
		/// </summary>
		/// <param name="name">command name/label for undo/redo list</param>
		/// <param name="executed">already executed</param>
		public CommandRecord(string name, bool executed)
		{
			m_name = new CommandName(name);
			m_executed = executed ? 1 : 0;
			m_Commands = new List<Command>();
		}

		/// <summary>
		/// add a command
		/// </summary>
		/// <param name="command">command to record</param>
		public void AddCommand(Command command)
		{
			m_Commands.Add(command);
		}

		/// <summary>
		/// Execute the command set
		/// </summary>
		/// <returns></returns>
		public bool Execute()
		{
			// Exceptions from any command are reported through the error handler and become a
			// false return, so callers only ever see success or failure.
			try
			{
				if (Rollup(Command.commandmode.execute))
				{
					// Counts every successful pass through the record: execute, undo or redo. A
					// record built as already executed starts at 1. Undo then gives 2, and a
					// following redo gives 3.
					m_executed++;
					return true;
				}
			}
			catch (Exception ex)
			{
				Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(ex);
			}
			return false;
		}

		/// <summary>
		/// undo the commands in reverse
		/// </summary>
		/// <returns></returns>
		public bool Undo()
		{
			try
			{
				if (Rollup(Command.commandmode.undo))
				{
					m_executed++;
					return true;
				}
			}
			catch (Exception ex)
			{
				Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(ex);
			}
			return false;
		}

		/// <summary>
		/// redo the commands
		/// </summary>
		/// <returns></returns>
		public bool Redo()
		{
			try
			{
				if (Rollup(Command.commandmode.redo))
				{
					m_executed++;
					return true;
				}
			}
			catch (Exception ex)
			{
				Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(ex);
			}
			return false;
		}

		/// <summary>
		/// internal method to run through the command sequence - forwards for execute or redo and backwards for undo
		/// </summary>
		/// <param name="mode">command mode</param>
		/// <returns>success</returns>
		protected bool Rollup(Command.commandmode mode)
		{
			if (mode == Command.commandmode.undo)
			{
				// Commands are undone in reverse order, so later steps are taken back before the
				// steps they depended on. For three commands the order is 2, 1, 0. Execute and
				// redo run 0, 1, 2.
				for (int i = m_Commands.Count - 1; i >= 0; i--)
				{
					Command cmd = m_Commands[i];
					// Stops at the first command that fails. Commands already run in this pass are
					// not rolled back.
					if (!cmd.Execute(mode))
						return false;
				}
			}
			else
			{ 
				for (int i = 0; i < m_Commands.Count; i++)
				{
					Command cmd = m_Commands[i];
					if (!cmd.Execute(mode))
						return false;
				}
			}

			return true;
		}
	}
	#endregion

	#region CommandStack
	/// <summary>
	/// Command Stack object for do / undo / redo stack
	/// </summary>
	public sealed class CommandStack : IUndoStack
	{
		/// <summary>
		/// Stack to store commands for the undo operation
		/// </summary>
		private readonly Stack<CommandRecord> m_UndoableCommands;

		/// <summary>
		/// Stack to store commands for the redo operation
		/// </summary>
		private readonly Stack<CommandRecord> m_RedoableCommands;

		/// <summary>
		/// In action flag for reentrancy stopper
		/// </summary>
		private bool m_inaction;

		/// <summary>
		/// delegate definition for Modified handler
		/// </summary>
		/// <param name="sender"></param>
		public delegate void ModifiedHandler(CommandStack sender);

		/// <summary>
		/// Modified event
		/// </summary>
		public event ModifiedHandler Modified;

		/// <summary>
		/// UndoStackReplaced event
		/// </summary>
		public event EventHandler UndoStackReplaced;

		/// <summary>
		/// we ARE the common stack
		/// </summary>
		CommandStack IUndoStack.UndoStack { get { return this; } }

		/// <summary>
		/// Constructor creates the two stacks.
		/// </summary>
		public CommandStack()
		{
			m_UndoableCommands = new Stack<CommandRecord>();
			m_RedoableCommands = new Stack<CommandRecord>();
			m_inaction = false;
		}


		/// <summary>
		/// true while inside an undo operation
		/// </summary>
		public bool InAction { get { return m_inaction; } }


		private void OnModified()
		{
			Modified?.Invoke(this);
		}

		/// <summary>
		/// Run this command record and add it to the undo command stack
		/// </summary>
		/// <param name="record">command to be performed</param>
		public bool AddCommand(CommandRecord record)
		{
			// The record is pushed only after it executes successfully. Any new action clears the
			// redo history, because records on the redo stack assume the state that existed before
			// this action.
			if (!record.Execute())
				return false;

			m_UndoableCommands.Push(record);
			m_RedoableCommands.Clear();
			OnModified();
			return true;
		}

		/// <summary>
		/// Run this command and add it to the undo command stack
		/// </summary>
		/// <param name="name">command name - for menu items</param>
		/// <param name="cmd">individual command</param>
		public bool AddCommand(string name, Command cmd)
		{
			CommandRecord record = new CommandRecord(name);
			record.AddCommand(cmd);
			return AddCommand(record);
		}

		/// <summary>
		/// Run this command and add it to the undo command stack
		/// </summary>
		/// <param name="name">command name - for menu items</param>
		/// <param name="cmd">individual command</param>
		public bool AddCommand(CommandName name, Command cmd)
		{
			CommandRecord record = new CommandRecord(name);
			record.AddCommand(cmd);
			return AddCommand(record);
		}

		/// <summary>
		/// Add a command record that has already been executed to the undo command stack
		/// </summary>
		/// <param name="record">command already performed</param>
		public bool AddExecutedCommand(CommandRecord record)
		{
			// Pushes without running anything. The caller must already have applied every command,
			// and each command must be able to undo from the current state.
			m_UndoableCommands.Push(record);
			m_RedoableCommands.Clear();
			OnModified();
			return true;
		}

		/// <summary>
		/// Add this already executed command to the undo command stack
		/// </summary>
		/// <param name="name">command name - for menu items</param>
		/// <param name="cmd">individual command</param>
		public bool AddExecutedCommand(string name, Command cmd)
		{
			CommandRecord record = new CommandRecord(name, true);
			record.AddCommand(cmd);
			return AddExecutedCommand(record);
		}

		/// <summary>
		/// return true if there is anything in the undo stack
		/// </summary>
		public bool CanUndo { get { return (m_UndoableCommands.Count > 0); } }

		/// <summary>
		/// return true if there is anything in the redo stack
		/// </summary>
		public bool CanRedo { get { return (m_RedoableCommands.Count > 0); } }

		/// <summary>
		/// main undo method pop a command off the stack and Undo it if we can
		/// </summary>
		public bool Undo()
		{
			try
			{
				// This flag stays set for the whole undo, including the Modified handlers. It is
				// cleared in finally even when the undo fails or throws.
				m_inaction = true;	// prevent reentrancy

				// pop last command, undo it and push it on the redo stack
				CommandRecord record = m_UndoableCommands.Pop();

				if (!record.Undo())
					return false;

				m_RedoableCommands.Push(record);
				OnModified();
				return true;
			}
			finally
			{
				m_inaction = false;
			}
		}

		/// <summary>
		/// main Redo method, pop a command off the stack and Execute it again if we can
		/// </summary>
		public bool Redo()
		{
			try
			{
				m_inaction = true;	// prevent reentrancy

				// pop command, do it again and push it on the undo stack
				CommandRecord record = m_RedoableCommands.Pop();

				// The redo stack is only pushed from Undo, so every record here has been undone at
				// least once.
				if (!record.Redo())
					return false;
				m_UndoableCommands.Push(record);
				OnModified();
				return true;
			}
			finally
			{
				m_inaction = false;
			}
		}

		/// <summary>
		/// get a list of commands for display purposes (e.g. tooltip text)
		/// </summary>
		/// <returns></returns>
		public string[] UndoCommandList()
		{
			return CommandList(m_UndoableCommands);
		}

		/// <summary>
		/// get a list of commands for display purposes (e.g. tooltip text)
		/// </summary>
		/// <returns></returns>
		public string[] RedoCommandList()
		{
			return CommandList(m_RedoableCommands);
		}

		/// <summary>
		/// get command descriptors list
		/// </summary>
		private string[] CommandList(Stack<CommandRecord> st)
		{
			// make a copy, does not destroy the stack
			CommandRecord[] cmds = st.ToArray();

			// new array for return
			string[] names = new string[cmds.Length];

			for (int i = 0; i < cmds.Length; i++)
			{
				names[i] = cmds[i].Label;
			}
			// return command names
			return names;
		}

		/// <summary>
		/// Clear both stacks
		/// </summary>
		public void Clear()
		{
			m_UndoableCommands.Clear();
			m_RedoableCommands.Clear();
			OnModified();
		}
	}
	#endregion

	#region UndoAgent
	/// <summary>
	/// class to link an undo stack to the Undo and Redo commands of the CommandAgent
	/// </summary>
	public class UndoAgent
	{
		/// <summary>
		/// visual controls for undo and redo dropdown (not the buttons, they're in a commandagent)
		/// </summary>
		private System.Windows.Forms.ToolStripDropDown undoDropDown, redoDropDown;
	
		/// <summary>
		/// The target undo list - used for access to undo and redo methods
		/// </summary>
		protected CommandStack m_target;

		/// <summary>
		/// index of the list item last found under the mouse
		/// </summary>
		private int lastSelectedIndex = -1;

		#region construction
		/// <summary>
		/// constructor
		/// </summary>
		public UndoAgent()
		{
			CommandAgent.Main.SetCommand("Undo", new EventHandler(toolEditUndo_ButtonClick));
			CommandAgent.Main.SetCommand("Redo", new EventHandler(toolEditRedo_ButtonClick));
		}
		#endregion

		#region target
		/// <summary>
		/// target for observation
		/// </summary>
		public CommandStack UndoTarget
		{
			get
			{
				return m_target;
			}

			set
			{
				// remove first
				if (m_target != null)
					m_target.Modified -= OnUndostackModified;

				m_target = value;

				CommandAgent agent = CommandAgent.Main;
				// With no target both buttons are disabled. A new target then refreshes them from
				// its own contents at once.
				agent["Undo"].Enabled = m_target != null;
				agent["Redo"].Enabled = m_target != null;

				if (m_target != null)
				{
					m_target.Modified += OnUndostackModified;
					OnUndostackModified(m_target);
				}
			}
		}
		#endregion

		#region initialize
		/// <summary>
		/// Initialise the undo and redo split buttons and their drop downs
		/// </summary>
		public void Initialize(System.Windows.Forms.ToolStripSplitButton toolEditUndo, System.Windows.Forms.ToolStripSplitButton toolEditRedo)
		{

			CommandAgent agent = CommandAgent.Main;
			agent["Undo"].AddItem(toolEditUndo);
			agent["Redo"].AddItem(toolEditRedo);

			undoDropDown  = new ToolStripDropDown();
			toolEditUndo.DropDown = undoDropDown;
			toolEditUndo.DropDown.Padding = Padding.Empty;
			toolEditUndo.AutoToolTip = false;

			// Multi-simple selection lets the mouse-move handler highlight several entries at once
			// without any clicks.
			ListBox unag = new ListBox() { IntegralHeight = false, Width = 100 };
			unag.MouseMove += new MouseEventHandler(listBox_MouseMove);
			unag.MouseLeave += new EventHandler(listBox_MouseLeave);
			unag.SelectionMode = SelectionMode.MultiSimple;

			unag.Click += new EventHandler(listBoxUndo_Click);

			ToolStripControlHost wrapper = new ToolStripControlHost(unag);
			wrapper.Margin = Padding.Empty;
			toolEditUndo.DropDownItems.Add(wrapper);

			toolEditUndo.DropDownOpening +=new EventHandler(toolEditUndo_DropDownOpening);

			redoDropDown = new ToolStripDropDown();
			toolEditRedo.DropDown = redoDropDown;
			toolEditRedo.DropDown.Padding = Padding.Empty;
			toolEditRedo.AutoToolTip = false;

			ListBox redog = new ListBox() { IntegralHeight = false, Width = 100 };
			redog.MouseMove += new MouseEventHandler(listBox_MouseMove);
			redog.MouseLeave += new EventHandler(listBox_MouseLeave);
			redog.SelectionMode = SelectionMode.MultiSimple;

			redog.Click += new EventHandler(listBoxRedo_Click);

			wrapper = new ToolStripControlHost(redog);
			wrapper.Margin = Padding.Empty;
			toolEditRedo.DropDownItems.Add(wrapper);

			toolEditRedo.DropDownOpening +=new EventHandler(toolEditRedo_DropDownOpening);
		}
		#endregion

		#region handlers
		private void listBoxUndo_Click(object sender, EventArgs e)
		{
			undoDropDown.Close();
		}

		private void listBoxRedo_Click(object sender, EventArgs e)
		{
			redoDropDown.Close();
		}
		private void listBox_MouseLeave(object sender, EventArgs e)
		{
			// Forgets the hovered item so the next mouse move recomputes the selection.
			lastSelectedIndex = -1;
		}
		private void listBox_MouseMove(object sender, MouseEventArgs e)
		{
			ListBox unag = (sender as ListBox);

			bool first = false;

			// still over the same item
			if (lastSelectedIndex > 0 )
			{
				if (unag.GetItemRectangle(lastSelectedIndex).Contains(e.Location))
					return;
			}

			// BeginUpdate and EndUpdate keep the list from redrawing for each selection change.
			unag.BeginUpdate();
			unag.SelectedItems.Clear();

			// Scans from the bottom item upward. Once the item under the mouse is found, every
			// item above it is selected, but not that item itself. Hovering over index 2 selects
			// indices 1 and 0. Because index 0 is the most recent record, this highlights the run
			// of actions in history order.
			for (int i = unag.Items.Count - 1; i >= 0; i--)
			{
				if (!first)
				{
					if (unag.GetItemRectangle(i).Contains(e.Location))
					{
						first = true;
						lastSelectedIndex = i;
					}
				}
				else
					unag.SelectedItems.Add(unag.Items[i]);
			}
			unag.EndUpdate();
		}

		private void toolEditUndo_ButtonClick(object sender, System.EventArgs e)
		{
			if (m_target.CanUndo)
				m_target.Undo();
		}

		private void toolEditRedo_ButtonClick(object sender, System.EventArgs e)
		{
			if (m_target.CanRedo)
				m_target.Redo();
		}

		private void toolEditUndo_DropDownOpening(object sender, System.EventArgs e)
		{
			ToolStripSplitButton TSSB = (ToolStripSplitButton)sender;

			// The list box is the only item in the drop-down, placed there by Initialize. It is
			// refilled from the stack each time the drop-down opens, so it always shows the
			// current history.
			ListBox c = (ListBox)((ToolStripControlHost)TSSB.DropDownItems[0]).Control;
			c.BeginUpdate();
			c.Items.Clear();
			c.Items.AddRange(m_target.UndoCommandList());
			c.EndUpdate();
		}

		private void toolEditRedo_DropDownOpening(object sender, System.EventArgs e)
		{
			ToolStripSplitButton TSSB = (ToolStripSplitButton)sender;

			ListBox c = (ListBox)((ToolStripControlHost)TSSB.DropDownItems[0]).Control;
			c.BeginUpdate();
			c.Items.Clear();
			c.Items.AddRange(m_target.RedoCommandList());
			c.EndUpdate();
		}
		#endregion

		#region change observation
		/// <summary>
		/// Observe the contents and enable the undo redo button on transition
		/// </summary>
		/// <param name="undo">Observed List</param>
		private void OnUndostackModified(CommandStack undo)
		{
			// Button state follows the stack contents, so it is refreshed after every push, pop or
			// clear.
			CommandAgent.Main["Redo"].Enabled = undo.CanRedo;
			CommandAgent.Main["Undo"].Enabled = undo.CanUndo;
		}
		#endregion
	}
	#endregion

	#region UndoLinkGridView
	/// <summary>
	/// A class for linking a data grid view to an undo stack
	/// </summary>
	public class UndoLinkGridView
	{
		protected System.Windows.Forms.DataGridView m_dgv;
		protected BindingSource m_bs;
		protected Point m_editcell;
		protected bool m_editing;
		protected object m_oldvalue;
		private CommandStack m_UndoStack;

		/// <summary>
		/// constructor - link the bindingsource to the datagrid view
		/// </summary>
		/// <param name="dgv"></param>
		/// <param name="bs"></param>
		public UndoLinkGridView(System.Windows.Forms.DataGridView dgv, BindingSource bs)
		{
			m_dgv = dgv;
			m_bs = bs;

			m_dgv.DataSource = m_bs;

			m_dgv.CellBeginEdit += new DataGridViewCellCancelEventHandler(DGV_CellBeginEdit);
			m_dgv.CellEndEdit += new DataGridViewCellEventHandler(DGV_CellEndEdit);
		}

		/// <summary>
		/// my CommandStack
		/// </summary>
		public CommandStack UndoStack
		{
			get { return m_UndoStack; }
			set { m_UndoStack = value; }
		}

		private void DGV_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
		{
			m_editcell.X = e.ColumnIndex;
			m_editcell.Y = e.RowIndex;

			// The grid column is mapped to a property of the bound item by its data property name,
			// ignoring case. The value is read before the edit begins, because after the edit only
			// the new value remains.
			PropertyDescriptor pd = m_bs.GetItemProperties(null).Find(m_dgv.Columns[e.ColumnIndex].DataPropertyName, true);
			if (pd != null)
			{
				m_oldvalue = pd.GetValue(m_bs[m_dgv.Rows[e.RowIndex].Index]);
				m_editing = true;
			}
			System.Diagnostics.Trace.WriteIf(pd == null, string.Format("DataGridView {0} Column {1} Cannot Map Propertname\"{2}\"", m_dgv.Name, m_dgv.Columns[e.ColumnIndex].Name, m_dgv.Columns[e.ColumnIndex].DataPropertyName));
		}

		private void DGV_CellEndEdit(object sender, DataGridViewCellEventArgs e)
		{
			if (m_editing)
			{
				// The command is recorded only when the edit ends on the same cell where it began.
				// Edits that cannot be mapped to a property leave the editing flag unset, so
				// nothing is recorded for them.
				if (m_editcell.X == e.ColumnIndex && m_editcell.Y == e.RowIndex)
				{
					PropertyDescriptor pd = m_bs.GetItemProperties(null).Find(m_dgv.Columns[e.ColumnIndex].DataPropertyName, true);
					if (pd != null)
					{
						// datagrid index can have the row header, bindingsource index will not
						int item = m_dgv.Rows[e.RowIndex].Index;
						if (m_UndoStack != null && !object.Equals(m_oldvalue, pd.GetValue(m_bs[item])))
							m_UndoStack.AddExecutedCommand("Edit", new ValueCommand<object>(m_bs[item], pd.Name, m_oldvalue, pd.GetValue(m_bs[item]), 0));
					}
					System.Diagnostics.Trace.WriteIf(pd == null, string.Format("DataGridView {0} Column {1} Cannot Map Propertname\"{2}\"", m_dgv.Name, m_dgv.Columns[e.ColumnIndex].Name, m_dgv.Columns[e.ColumnIndex].DataPropertyName));
				}
			}
			// Always cleared, so each begin-edit starts a fresh capture.
			m_editing = false;
		}
	}
	#endregion

	// this class and it's interface is for data entry forms where there is an existing
	// UndoStack available

	#region UndoSource
	/// <summary>
	/// class to aggregate the stacks into
	/// </summary>
	public sealed class UndoSource : IUndoStack
	{
		/// <summary>
		/// source provider for the stack, shadows parent reference so that no extra search of the parent is required on each undostack request
		/// </summary>
		private IUndoStack m_UndoStack;

		/// <summary>
		/// Event stub for UndoStackReplaced
		/// </summary>
		public event EventHandler UndoStackReplaced;

		/// <summary>
		/// constructor, no initialisation (for designer)
		/// </summary>
		public UndoSource()
		{
		}

		/// <summary>
		/// Attach to the provider (a Form) and directly to the parent object.
		/// </summary>
		public CommandStack CommandStack
		{
			// Reads through the provider each time, so the stack returned changes whenever the
			// provider's stack changes.
			get { return m_UndoStack.UndoStack; }
			set
			{
				// release the current provider
				if (m_UndoStack != null)
					m_UndoStack.UndoStackReplaced -= OnParentUndoStackReplaced;

				m_UndoStack = value;

				// shadow the new provider
				if (m_UndoStack != null)
					m_UndoStack.UndoStackReplaced += OnParentUndoStackReplaced;
			}
		}

		/// <summary>
		/// explicit implementation of the IUndoStack interface
		/// bubble down the interface
		/// </summary>
		CommandStack IUndoStack.UndoStack { get { return m_UndoStack.UndoStack; } }

		/// <summary>
		/// pass up Undo stack change events
		/// </summary>
		/// <param name="sender">ignored</param>
		/// <param name="e">event arguments, e ignored</param>
		private void OnParentUndoStackReplaced(object sender, EventArgs e)
		{
			// Re-raises the event with this object as sender, so listeners further down the chain
			// attach only to their nearest source.
			OnCommandStackReplaced(e);
		}

		/// <summary>
		/// raises the UndoStackReplaced event
		/// </summary>
		/// <param name="e">An EventArgs that contains the event data</param>
		private void OnCommandStackReplaced(EventArgs e)
		{
			UndoStackReplaced?.Invoke(this, e);
		}
	}
	#endregion

	#region ReferenceSource
	/// <summary>
	/// class to accompany UndoSource to aggregate the references into
	/// </summary>
	public sealed class ReferenceSource<T> : IReference<T> where T : class
	{
		/// <summary>
		/// source provider for the reference, shadows parent reference so that no extra search of the parent is required on each request
		/// </summary>
		private IReference<T> m_Reference;

		/// <summary>
		/// Event stub for ReferenceReplaced
		/// </summary>
		public event EventHandler ReferenceReplaced;

		/// <summary>
		/// constructor, no initialisation (for designer)
		/// </summary>
		public ReferenceSource()
		{
		}

		/// <summary>
		/// Attach to the provider (an observer interface) and shadow the parent object.
		/// </summary>
		public IReference<T> Reference
		{
			get { return m_Reference; }
			set
			{
				// release the current provider
				if (m_Reference != null)
					m_Reference.ReferenceReplaced -= OnParentReferenceReplaced;

				m_Reference = value;

				// shadow the new provider
				if (m_Reference != null)
					m_Reference.ReferenceReplaced += OnParentReferenceReplaced;
			}
		}

		/// <summary>
		/// explicit implementation of the IReference interface
		/// bubble down the interface
		/// </summary>
		T IReference<T>.Reference { get { IReference<T> r = m_Reference; return (r != null) ? r.Reference : default(T); } }

		/// <summary>
		/// pass up reference change events
		/// </summary>
		/// <param name="sender">ignored</param>
		/// <param name="e">event arguments, e ignored</param>
		private void OnParentReferenceReplaced(object sender, EventArgs e)
		{
			OnReferenceReplaced(e);
		}

		/// <summary>
		/// raises the ReferenceReplaced event
		/// </summary>
		/// <param name="e">An EventArgs that contains the event data</param>
		private void OnReferenceReplaced(EventArgs e)
		{
			ReferenceReplaced?.Invoke(this, e);
		}
	}

	#endregion

	#region ReferenceRoot
	/// <summary>
	/// root for starting a ReferenceSource linked chain
	/// </summary>
	public sealed class ReferenceRoot<T> : IReference<T> where T : class
	{
		/// <summary>
		/// reference to the root object
		/// </summary>
		private readonly T m_root;

		/// <summary>
		/// EventHandler stub for ReferenceReplaced
		/// </summary>
		public event EventHandler ReferenceReplaced;

		/// <summary>
		/// constructor stores the root object
		/// </summary>
		public ReferenceRoot(T root)
		{
			m_root = root;
		}

		/// <summary>
		/// Interface IReference Ref accessor
		/// </summary>
		T IReference<T>.Reference
		{
			// The root holds a fixed object and never raises ReferenceReplaced. It ends the chain
			// of sources.
			get { return m_root; }
		}
	}
	#endregion

	#region UndoPropertyChange
	/// <summary>
	/// Hook a new undo stack up to standard controls and watch them for changes
	/// </summary>
	public class UndoPropertyChange
	{
		/// <summary>
		/// store last and new value, need old value for undo
		/// </summary>
		protected Dictionary<string, object> m_oldvalues; // store old value as reference

		/// <summary>
		/// UndoStack to add state to
		/// </summary>
		private CommandStack m_UndoStack;

		/// <summary>
		/// constructor links binding source
		/// </summary>
		public UndoPropertyChange(BindingSource bs)
		{
			AddSource(bs);
			m_oldvalues = new Dictionary<string, object>();
		}

		/// <summary>
		/// link to a new binding context
		/// </summary>
		/// <param name="bs"></param>
		protected void AddSource(BindingSource bs)
		{
			// The subscriptions are made on the given source only. No reference to it is stored
			// here.
			bs.BindingComplete += new BindingCompleteEventHandler(b_BindingComplete);
			bs.DataSourceChanged += new EventHandler(m_bs_DataSourceChanged);
			bs.CurrentChanged += new EventHandler(m_bs_CurrentChanged);
		}

		/// <summary>
		/// reset the stored old values
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void m_bs_CurrentChanged(object sender, System.EventArgs e)
		{
			// editing a new object?
			m_oldvalues.Clear();
		}

		/// <summary>
		/// data source changed
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void m_bs_DataSourceChanged(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// bindingcomplete listener for bound controls
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void b_BindingComplete(object sender, BindingCompleteEventArgs e)
		{
			// When the control is filled from the data source, the current value of the property
			// is remembered as the value to return to on undo.
			if (e.BindingCompleteContext == BindingCompleteContext.ControlUpdate && e.BindingCompleteState == BindingCompleteState.Success)
			{
				PropertyInfo pi = e.Binding.BindingManagerBase.Current.GetType().GetProperty(e.Binding.BindingMemberInfo.BindingMember);
				if (pi != null)
					m_oldvalues[e.Binding.BindingMemberInfo.BindingMember] = pi.GetValue(e.Binding.BindingManagerBase.Current, null);
			}

			// When the control writes back to the data source, an undo entry is added only if an
			// old value was remembered for this member.
			if (e.BindingCompleteContext == BindingCompleteContext.DataSourceUpdate && e.BindingCompleteState == BindingCompleteState.Success)
			{
				PropertyInfo pi = e.Binding.BindingManagerBase.Current.GetType().GetProperty(e.Binding.BindingMemberInfo.BindingMember);
				if (pi != null)
				{
					object ov;
					if (m_oldvalues.TryGetValue(e.Binding.BindingMemberInfo.BindingMember, out ov))
					{
						object nv = pi.GetValue(e.Binding.BindingManagerBase.Current, null);
						// The reference test skips identical objects. The Equals test then skips
						// boxed values that are equal, such as two equal integers, so an unchanged
						// value adds no entry.
						if (ov != nv)
						{
							if (ov != null && ov.Equals(nv))
								return;

							m_UndoStack.AddExecutedCommand("Edit", new ValueCommand<object>(e.Binding.BindingManagerBase.Current, e.Binding.BindingMemberInfo.BindingMember, ov, nv, 0));
						}
					}
				}
			}
		}

		/// <summary>
		/// my CommandStack
		/// </summary>
		public CommandStack UndoStack
		{
			get { return m_UndoStack; }
			set { m_UndoStack = value; }
		}
	}
	#endregion
}
