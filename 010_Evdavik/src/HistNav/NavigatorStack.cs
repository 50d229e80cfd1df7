/*
 * Keeps a browser-style back/forward history of INavigateTarget objects as a list plus the index
 * of the current entry. AddTarget drops any forward entries, moves a target that is already listed
 * to the end, and then navigates to it. Step moves relative to the current index. Both go through
 * NavigateTo, which asks the targets for permission and then runs the leave/enter hooks around the
 * events and the index update. While a move is in progress, m_navigating is set, so any AddTarget
 * call made from hooks or event handlers is ignored.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace HistNav
{
    public class NavigatorStack
    {
        private List<INavigateTarget> m_Items;
        /// <summary>
        /// -1 means there is no current entry; otherwise this is an index into m_Items.
        /// </summary>
        private int m_current;

        public delegate void ModifiedHandler(NavigatorStack sender, INavigateTarget newnode);
        public event ModifiedHandler BeforeModified;
        public event ModifiedHandler Modified;

        public NavigatorStack()
        {
            m_Items = new List<INavigateTarget>();
            m_current = -1;
        }

        protected void OnModified(INavigateTarget newnode)
        {
            if (Modified!=null)
                Modified(this,newnode);
        }

        protected void OnBeforeModified(INavigateTarget newnode)
        {
            if (BeforeModified != null)
                BeforeModified(this,newnode);
        }

        protected bool m_navigating = false;

        protected const int MaxListLength = 25;

        public void AddTarget(INavigateTarget target)
        {
            if (!m_navigating)
            {
                // Discards the forward history. For example, with 5 items and m_current 1, this
                // removes indices 2 to 4 (a count of 3).
                if (m_current + 1 < m_Items.Count)
                {
                    m_Items.RemoveRange(m_current + 1, m_Items.Count - (m_current + 1));
                }

                // An existing target is moved rather than duplicated. Removing an entry before the
                // current one shifts every later index down, so m_current is decremented to keep
                // pointing at the same item.
                int idx = m_Items.IndexOf(target);
                if (idx >= 0)
                {
                    m_Items.RemoveAt(idx);
                    if (idx < m_current)
                        m_current--;
                }
                m_Items.Add(target);                
                m_navigating = true;
                // NavigateTo can refuse through CanLeave or CanEnter. In that case the target
                // stays appended but m_current keeps its old value, so CanForward becomes true.
                NavigateTo(m_Items.Count - 1);
                m_navigating = false;
            }
        }

        /// <summary>
        /// Returns null while the history is empty or after Clear.
        /// </summary>
        public INavigateTarget Current
        {
            get
            {
                if (m_current >= 0)
                    return m_Items[m_current];
                return null;
            }
        }

        public bool CanBackward
        {
            get { return m_current>0; }
        }

        public bool CanForward
        {
            get { return (m_current + 1 < m_Items.Count); }
        }

        /// <summary>
        /// The permission checks come first, so a refusal changes nothing. m_current is set only
        /// after target.NavigateTo, so BeforeModified handlers still see the old Current, while
        /// Modified handlers see the new one.
        /// </summary>
        protected bool NavigateTo(int newindex)
        {
            if (newindex < 0 || newindex >= m_Items.Count)
                return false;

            INavigateTarget current = Current;
            INavigateTarget target = m_Items[newindex];
            if (current != null && !current.CanLeave())
                return false;

            if (!target.CanEnter())
                return false;

            if (current != null)
                current.BeforeLeave();
            target.BeforeEnter();
            OnBeforeModified(target);
            target.NavigateTo();
            m_current = newindex;
            OnModified(target);
            if (current != null)
                current.AfterLeave();
            target.AfterEnter();

            return true;
        }

        public bool Step(int steps)
        {
            // Both bounds are checked before indexing. For example, with m_current 3 and steps -2
            // the target is index 1. A target whose IsValid is false makes the step fail rather
            // than being skipped.
            if ((m_current + steps < m_Items.Count) && (m_current + steps >= 0) && m_Items[m_current + steps].IsValid())
            {
                m_navigating = true;
                bool ok = NavigateTo(m_current + steps);
                m_navigating = false;
                return ok;
            }
            else
                return false;
        }

        public string[] ShortBackwardList()
        {
            return BackwardList(true, MaxListLength);
        }

        public string[] ShortForwardList()
        {
            return ForwardList(true, MaxListLength);
        }

        public string[] FullBackwardList()
        {
            return BackwardList(false,MaxListLength);
        }
        
        public string[] FullForwardList()
        {
            return ForwardList(false,MaxListLength);
        }

        /// <summary>
        /// Lists entries after the current one, nearest first. Both the Full and Short variants cap
        /// at MaxListLength; they differ only in using FullName or ShortName.
        /// </summary>
        protected string[] ForwardList(bool shortlist, int maxitems)
        {
            List<string> items = new List<string>();
            for(int i=m_current+1;i<m_Items.Count && items.Count<maxitems;i++)
            {
                items.Add(shortlist ? m_Items[i].ShortName : m_Items[i].FullName);
            }
            return items.ToArray();
        }

        protected string[] BackwardList(bool shortlist,int maxitems)
        {
            List<string> items = new List<string>();
            // Walks down from just before the current entry, so the most recent entry comes first.
            for (int i = m_current-1; i >=0 && items.Count < maxitems; i--)
            {
                items.Add(shortlist ? m_Items[i].ShortName : m_Items[i].FullName);
            }
            return items.ToArray();
        }

        public void Clear()
        {
            m_Items.Clear();
            m_current = -1;
            // Only Modified is raised, with null. No BeforeModified event and no leave hooks run
            // for the entry that was current.
            OnModified(null);
        }
    }
}
