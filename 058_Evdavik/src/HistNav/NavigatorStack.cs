/*
 * Keeps a back/forward history of navigation targets fed by a NavigationGovernor. When the
 * governor reports a navigation this stack did not request, the target is appended after the
 * current entry and any forward entries are dropped. Step and NavigateTo move the current position
 * and ask the governor to carry out the navigation. While they run, m_navigating keeps the
 * resulting callback from being added again. Listeners get BeforeModified before an append and
 * Modified after each change of the list or position.
 */
using Evdavik.Commands.FavHistNav;
using System;
using System.Collections.Generic;

namespace HistNav {
    public class NavigatorStack {
        private readonly List<INavigateTarget> m_Items;
        private readonly NavigationGovernor m_governor;
        /// <summary>
        /// Index of the current entry in m_Items. It is -1 when the list is empty and otherwise
        /// lies in 0..Count-1.
        /// </summary>
        private int m_current;
        /// <summary>
        /// True only while NavigateTo runs, so AddTarget ignores targets the governor reports
        /// during that call.
        /// </summary>
        protected bool m_navigating;

        protected const int MaxListLength = 25;

        public delegate void ModifiedHandler(NavigatorStack sender, INavigateTarget newnode);
        public event ModifiedHandler BeforeModified;
        public event ModifiedHandler Modified;

        /// <summary>The entry shown now, or null when the list is empty.</summary>
        public INavigateTarget Current => m_current >= 0 && m_current < m_Items.Count ? m_Items[m_current] : null;

        public NavigatorStack(NavigationGovernor governor) {
            this.m_Items = new List<INavigateTarget>();
            this.m_current = -1;
            this.m_governor = governor;
            this.m_governor.AfterNavigation += M_governor_AfterNavigation;
        }

        private void M_governor_AfterNavigation(NavigationEventArgs args) {
            // Navigations this stack requested itself are already in the list, so they are not
            // added a second time.
            if (args.RequestedBy != (object)this) {
                if (args.NewTarget != null) {
                    BeforeModified?.Invoke(this, args.NewTarget);
                    AddTarget(args.NewTarget);
                    Modified?.Invoke(this, Current);
                }
            }
        }

        private void AddTarget(INavigateTarget target) {
            if (!m_navigating) {
                // Going somewhere new discards the forward part. With 5 items and m_current 2,
                // entries 3 and 4 are removed before the target is added.
                if (m_current + 1 < m_Items.Count)
                    m_Items.RemoveRange(m_current + 1, m_Items.Count - (m_current + 1));
                // A target already in the list moves to its end.
                var exist = m_Items.IndexOf(target);
                if (exist >= 0)
                    m_Items.RemoveAt(exist);
                m_Items.Add(target);
                m_current = m_Items.Count - 1;
            }
        }

        public bool CanBackward
        {
            get => m_current > 0;
        }

        public bool CanForward
        {
            get => m_current + 1 < m_Items.Count;
        }

        protected bool NavigateTo(int newindex) {
            try {
                m_navigating = true;
                if (newindex < 0 || newindex >= m_Items.Count)
                    return false;
                // The governor can veto by returning null. In that case m_current stays as it was
                // and Modified is not raised.
                var args = m_governor.BeforeNavigateTo(this, m_Items[newindex]);
                if (args == null)
                    return false;
                // m_current is set before DoNavigateTo runs, so Current already returns the new
                // entry during that call.
                m_current = newindex;
                m_governor.DoNavigateTo(args);
                Modified?.Invoke(this, Current);
                return true;
            } finally {
                m_navigating = false;
            }
        }

        public bool Step(int steps) {
            // steps is relative: -1 goes back one entry and +2 forward two. The target must lie
            // inside the list and report IsValid. An invalid entry is not skipped; the step simply
            // returns false.
            if (m_current + steps < m_Items.Count && m_current + steps >= 0 && m_Items[m_current + steps].IsValid())
                return NavigateTo(m_current + steps);
            else
                return false;
        }

        public string[] ShortBackwardList() => BackwardList(true, MaxListLength);

        public string[] ShortForwardList() => ForwardList(true, MaxListLength);

        public string[] FullBackwardList() => BackwardList(false, MaxListLength);

        public string[] FullForwardList() => ForwardList(false, MaxListLength);

        /// <summary>
        /// Collects the entries after the current one, nearest first, stopping at maxitems names.
        /// </summary>
        protected string[] ForwardList(bool shortlist, int maxitems) {
            var lstStrings = new List<string>();
            for (int i = m_current + 1; i < m_Items.Count && lstStrings.Count < maxitems; i++) {
                if (shortlist)
                    lstStrings.Add(m_Items[i].ShortName);
                else
                    lstStrings.Add(m_Items[i].FullName);
            }
            return lstStrings.ToArray();
        }

        /// <summary>
        /// Walks from the entry just before the current one down to index 0, so the most recent
        /// back entry comes first.
        /// </summary>
        protected string[] BackwardList(bool shortlist, int maxitems) {
            var lstStrings = new List<string>();
            for (int i = m_current - 1; 0 <= i && lstStrings.Count < maxitems; i--) {
                if (shortlist)
                    lstStrings.Add(m_Items[i].ShortName);
                else
                    lstStrings.Add(m_Items[i].FullName);
            }
            return lstStrings.ToArray();
        }

        public void Clear() {
            m_Items.Clear();
            m_current = -1;
            // Listeners receive a null node here, unlike every other Modified call.
            Modified?.Invoke(this, null);
        }
    }
}
