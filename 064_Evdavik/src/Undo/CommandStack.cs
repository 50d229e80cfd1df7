using System;
using System.Collections;
using System.Collections.Generic;
using NavUndoStack=System.Collections.Generic.Stack<Evdavik.Undo.CommandRecord>;


namespace Evdavik.Undo
{
    /// <summary>
    /// The only implementation of the IUndoStack interface other than
    /// class UndoSource.
    /// </summary>
    public sealed class CommandStack : IUndoStack
    {
        public CommandStack()
        {
            m_UndoableCommands = new NavUndoStack();
            m_RedoableCommands = new NavUndoStack();
            m_inaction = false;
        }

        public bool InAction 
        { 
            get {
                return m_inaction;
            }
        }        
        
        // Modified Events are fired when undo states change

        public delegate void ModifiedHandler(CommandStack  sender);

        public event ModifiedHandler Modified;

        private void OnModified()
        {
            if (Modified!=null)
                 Modified(this);
        }
        
        //! AddCommand adds an undoable command and executes it
        public bool AddCommand(CommandRecord record)
        {
            // A record that fails to execute is never pushed, so the undo history only holds
            // records that ran.
            if (! record.Execute()) return false;
            m_UndoableCommands.Push(record);
            // Any new edit discards the redo history, since those records were made against a
            // state that no longer exists.
            m_RedoableCommands.Clear();
            OnModified();
            return true;
        }

        //! AddCommand adds an undoable command and executes it
        public bool AddCommand(string name, Command cmd)
        {
            CommandRecord record = new CommandRecord(name);
            record.AddCommand(cmd);
            return this.AddCommand(record);
        }

        //! AddCommand adds an undoable command and executes it
        //! Note: constructor's use .Label - and require the label-be defined / resourced.
        public bool AddCommand(CommandName name, Command cmd)
        {
            CommandRecord record = new CommandRecord(name);
            record.AddCommand(cmd);
            return this.AddCommand(record);
        }

        /// <summary>
        /// Pushes without executing; the caller must already have applied the change.
        /// </summary>
        public bool AddExecutedCommand(CommandRecord record)
        {
            m_UndoableCommands.Push(record);
            m_RedoableCommands.Clear();
            OnModified();
            return true;
        }

        //! AddExecutedCommand adds an undoable command and does not execute
        //! it.  Appropriate for use with editing events.
        //! Note: constructor's use .Label - and require the label-be defined / resourced.
        public bool AddExecutedCommand(string name, Command cmd)
        {
            CommandRecord record = new CommandRecord(name, true);
            record.AddCommand(cmd);
            return this.AddExecutedCommand(record);
            
        }

        public bool CanUndo
        {
            get
            {
                return (m_UndoableCommands.Count>0);
            }
        }

        public bool CanRedo 
        {
            get
            { 
                return (m_RedoableCommands.Count>0);
            }
        }


        //! Undo 
        public bool Undo()
        {
            try
            {
                m_inaction = true;
                // Pop throws on an empty stack, so callers check CanUndo first. If the record's
                // undo fails it is dropped from both stacks.
                CommandRecord record = m_UndoableCommands.Pop();
                if (! record.Undo()) return false;

                // the undo item now becomes a redo item
                m_RedoableCommands.Push(record);

                OnModified();
                return true;
            }
            finally
            {
                m_inaction = false;
            }
        }

        public bool Redo() 
        {
            try 
            { 
                // InAction stays true while commands run, so listeners can tell edits caused by
                // undo or redo from user edits.
                m_inaction = true;

                // Pop throws on an empty stack, so callers check CanRedo first; a record whose
                // redo fails is lost from both stacks.
                CommandRecord record = m_RedoableCommands.Pop();
                if (! record.Redo()) return false;

                // the undo item now be placed back on the undo stack

                m_UndoableCommands.Push(record);

                OnModified();
                return true;
            }
            finally
            {
                m_inaction = false;
            }
        }

        public string[] UndoCommandList()
        {
             // Stack doesn't enumerate in stack order
            return CommandList(m_UndoableCommands);
        }
        
        public string[] RedoCommandList()
        {
            // Stack doesn't enumerate in stack order
            return CommandList(m_RedoableCommands);    
        }
        
        protected string[] CommandList(NavUndoStack st)
        {
            // ToArray returns items in pop order, so index 0 is the record that the next undo or
            // redo will use.
            CommandRecord[] records = st.ToArray();
            string[] items = new string[records.Length];
            for (int i=0; i<records.Length; i++)
            {
                items[i] = records[i].Label;
            }
            return items;
        }

        /// <summary>
        /// Raises Modified even when both stacks were already empty.
        /// </summary>
        public void Clear()
        {
            m_UndoableCommands.Clear();
            m_RedoableCommands.Clear(); 
            OnModified();
        }


        #region IUndoStack Members

        /// <summary>
        /// A CommandStack is its own root; UndoStackReplaced is never raised by this class.
        /// </summary>
        CommandStack IUndoStack.UndoStack
        {
            get { return this; }
        }

        public event EventHandler UndoStackReplaced;

        #endregion


        NavUndoStack m_UndoableCommands, m_RedoableCommands;
        bool m_inaction;
    }
}
