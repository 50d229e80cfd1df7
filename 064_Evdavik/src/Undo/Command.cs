/*
 * Base for undoable actions: a subclass implements Execute, which receives execute, undo or redo
 * as the mode and reports success as a bool. The mode field starts at execute.
 */
namespace Evdavik.Undo
{
    /// <summary>
    /// Abstract class supporting section 4.1.1 (21-Dec-2000) <c>Abstract Class Command.</c>
    /// </summary>
    public abstract class Command
    {
        public delegate void NotifyChangeDelegate(Command command);

        public enum commandmode {execute, undo, redo };
        
        public Command()                                
        { 
            m_mode=commandmode.execute;
        }
        public abstract bool Execute(commandmode mode);
        public commandmode CommandMode      { get { return m_mode; } }

        public event NotifyChangeDelegate    NotifyChange;

        public virtual void OnNotifyChange(Command command)
        {
            // With no subscribers the null check skips the call, so raising does nothing.
            if (NotifyChange!=null) NotifyChange(command);
        }

        public virtual bool PassToObject() { return false; }

        protected commandmode m_mode;

    }
}
