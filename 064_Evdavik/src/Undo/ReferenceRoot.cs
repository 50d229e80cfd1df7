using System;

namespace Evdavik.Undo
{
    /// <summary>
    /// ReferenceRoot - helper class that implements IReference
    /// by returning the given root as the reference.
    /// </summary>
    public sealed class ReferenceRoot<T> : IReference<T> where T: class
    {
        public ReferenceRoot(T root)
        {
            m_root = root;
        }

        #region IReference<T> Members
        /// <summary>
        /// The root is fixed at construction and ReferenceReplaced is never raised.
        /// </summary>
        T IReference<T>.Reference => m_root;

        // You won't ever see this warning go away because no one adds a listener
        public event EventHandler ReferenceReplaced;

        private readonly T m_root;

        #endregion
    }
}
