/*
 * Forwards an IReference<T> from a parent that can be replaced. Reading the T-typed reference asks
 * the current parent and yields null while no parent is set. Setting Reference moves the
 * ReferenceReplaced subscription from the old parent to the new one. Replacement events from the
 * current parent are then re-raised with this object as sender.
 */
using System;
using System.Diagnostics.CodeAnalysis;

namespace Evdavik.Undo
{
    /// <summary>
    /// An abstract source of an <see cref="IReference"/>.
    /// </summary>
    public sealed class ReferenceSource<T> : IReference<T> where T: class
    {

        public ReferenceSource()
        {
            
        }

        #region IReference Members

        public IReference<T> Reference
        {
            get { return m_Reference; }
            set
            {
                // Unsubscribing first stops a discarded parent from raising events through this
                // object.
                if (m_Reference!=null)
                    m_Reference.ReferenceReplaced -= new EventHandler(OnParentReferenceReplaced);
                
                m_Reference = value; 

                if (m_Reference!=null)
                    m_Reference.ReferenceReplaced += new EventHandler(OnParentReferenceReplaced);
            }
        }

        // The namespace pollution is unclear and deserves review.  
        
        T IReference<T>.Reference
        {
            get { return m_Reference?.Reference; }
        }

        public event EventHandler ReferenceReplaced;


        private void OnParentReferenceReplaced(object sender, EventArgs e)
        {
            OnReferenceReplaced(e); // propogates the replaced event
        }

        private void OnReferenceReplaced(EventArgs e)
        {
            if (ReferenceReplaced!=null)
                ReferenceReplaced(this, e);
        }

        #endregion

        IReference<T> m_Reference;
    }
}
