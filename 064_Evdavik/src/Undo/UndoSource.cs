/*
 * Forwards the undo stack of a parent IUndoStack that can be replaced. Reading CommandStack or
 * IUndoStack.UndoStack asks the current parent for its UndoStack, so both getters need a parent to
 * be set. Setting CommandStack moves the UndoStackReplaced subscription from the old parent to the
 * new one. Each replacement event from the parent is re-raised with this object as sender.
 */
using System;
using System.Diagnostics.CodeAnalysis;


namespace Evdavik.Undo
{
    /// <remarks>
    /// Supports section 4.1.11 (22-Dec-2000) <c>UndoSource</c>
    /// Part of 4.1.13 <c>Simple Example</c>
    /// </remarks>
    public sealed class UndoSource : IUndoStack
    {
        public UndoSource()
        {
            
        }

        #region IUndoStack Members

        public CommandStack CommandStack
        {
            get { return m_UndoStack.UndoStack; }
            set
            {
                // Unsubscribing first stops a discarded parent from raising events through this
                // object.
                if (m_UndoStack!=null)
                    m_UndoStack.UndoStackReplaced -= new EventHandler(OnParentUndoStackReplaced);
                
                // The setter takes a CommandStack, which the field holds through IUndoStack; a
                // CommandStack's UndoStack returns itself.
                m_UndoStack = value; 

                if (m_UndoStack!=null)
                    m_UndoStack.UndoStackReplaced += new EventHandler(OnParentUndoStackReplaced);
            }
        }

        // The namespace pollution is unclear and deserves review.

        CommandStack IUndoStack.UndoStack
        {
            get { return m_UndoStack.UndoStack; }
        }

        public event EventHandler UndoStackReplaced;

        private void OnParentUndoStackReplaced(object sender, EventArgs e)
        {
            OnCommandStackReplaced(e); // propogates the replaced event
        }

        private void OnCommandStackReplaced(EventArgs e)
        {
            if (UndoStackReplaced!=null)
                UndoStackReplaced(this, e);
        }

        #endregion

        IUndoStack m_UndoStack;
    }
}
