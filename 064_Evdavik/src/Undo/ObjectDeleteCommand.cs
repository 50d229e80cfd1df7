namespace Evdavik.Undo
{
    /// <remarks>
    /// Supports section 4.1.10 (22-Dec-2000) <c>Undo command for Delete operation</c>
    /// 
    /// </remarks>

    public class ObjectDeleteCommand<T> : Command
    {
        protected IUndoList<T> m_list; 
        protected T m_pObject;              // The object being deleted
        protected int m_index;              // the object index (for undos)

        /// <summary>
        /// The list must support IndexOf, Remove and InsertAt; the deleted object is held here so undo can
        /// put the same instance back.
        /// </summary>
        public ObjectDeleteCommand(IUndoList<T> target, T deleteobject)
        {
            m_list = target;
            m_pObject = deleteobject;
            m_index   = -1;
        }
        
        public override bool Execute(commandmode mode)
        {
            if (mode == commandmode.execute || mode == commandmode.redo)
            {
                m_index = m_list.IndexOf(m_pObject);
                return m_list.Remove(m_pObject);
            }
            // Undo reinserts at m_index, the position the object had before it was removed.
            return m_list.InsertAt(m_index, m_pObject);
        }   

    }
}
