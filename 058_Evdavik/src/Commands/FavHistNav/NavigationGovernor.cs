/*
 * Runs a two-phase navigation between targets. BeforeNavigateTo checks that the current target may
 * be left and the new one entered, notifies both and the BeforeNavigation subscribers, and returns
 * the args, or null as a veto. DoNavigateTo then makes the new target current, raises
 * AfterNavigation, and calls AfterLeave and AfterEnter. NavigateTo chains both phases, and callers
 * who use the phases separately must hand the first phase's args to the second. Clear empties the
 * governor's history stack, which is built with a reference to the governor, and resets the
 * current target.
 */
namespace Evdavik.Commands.FavHistNav
{
    public class NavigationEventArgs
    {
        public readonly NavigationGovernor Sender;
        public readonly HistNav.INavigateTarget OldTarget;
        public readonly HistNav.INavigateTarget NewTarget;
        public readonly object RequestedBy;
                
        /// <summary>
        /// Being protected, this constructor is reached only by derived types, here the governor's
        /// nested args class.
        /// </summary>
        protected NavigationEventArgs(NavigationGovernor sender, HistNav.INavigateTarget oldTarget, HistNav.INavigateTarget newTarget, object requestedBy)
        {
            this.Sender = sender;
            this.OldTarget = oldTarget;
            this.NewTarget = newTarget;
            this.RequestedBy = requestedBy;



        }
    }

    public class NavigationGovernor
    {
        public delegate void NavigationHandler(NavigationEventArgs args);
        public event NavigationHandler BeforeNavigation;
        public event NavigationHandler AfterNavigation;

        private readonly HistNav.NavigatorStack m_stack;
        private HistNav.INavigateTarget m_current;


        public NavigationGovernor()
        {
            this.m_stack = new HistNav.NavigatorStack(this);
        }


        public HistNav.INavigateTarget Current
        {
            get { return m_current; }
        }

        public HistNav.NavigatorStack UndoStack
        {
            get { return m_stack; }
        }


        protected void OnAfterNavigation(NavigationEventArgs args)
        {
            if (AfterNavigation != null)
                AfterNavigation(args);
        }

        protected void OnBeforeNavigation(NavigationEventArgs args)
        {
            if (BeforeNavigation != null)
                BeforeNavigation(args);
        }

        class MyModifiedHandlerArgs : NavigationEventArgs
        {
            public MyModifiedHandlerArgs( NavigationGovernor sender,
                HistNav.INavigateTarget oldTarget,
                HistNav.INavigateTarget newTarget,
                object requestedBy
                    ) : base(sender, oldTarget, newTarget, requestedBy )
            {            
            }

        }


        public NavigationEventArgs BeforeNavigateTo(object RequestBy, HistNav.INavigateTarget newTarget)
        {
            // Vetoes are checked first, so no Before callback fires for a refused navigation.
            // newTarget must not be null, since CanEnter is called on it.
            if (m_current != null && false == m_current.CanLeave())
                return null;

            if (false == newTarget.CanEnter())
                return null;

            // OldTarget is taken from Current at this point, and DoNavigateTo later uses this
            // snapshot, not whatever is current then.
            var args = new MyModifiedHandlerArgs(this, this.Current, newTarget, RequestBy);


            if (m_current != null)
                m_current.BeforeLeave(args);



            newTarget.BeforeEnter(args);

            OnBeforeNavigation(args);


            return args;
        }

        public void DoNavigateTo(NavigationEventArgs args)
        {
            // Current is set before subscribers and the After callbacks run, so they already see
            // the new target. The args are not checked again here.
            m_current = args.NewTarget;
            OnAfterNavigation(args);

             if (args.OldTarget != null)
                args.OldTarget.AfterLeave(args);

            if (args.NewTarget != null)
                args.NewTarget.AfterEnter(args);
        }

        public bool NavigateTo(object RequestBy, HistNav.INavigateTarget newTarget)
        {
            var args = BeforeNavigateTo(RequestBy, newTarget);
            if (args != null)
            {
                this.DoNavigateTo(args);
                return true;
            }

            return false;           
        }

        public void Clear()
        {
            m_current = null;
            m_stack.Clear();
            // The old target gets no leave callbacks. Subscribers receive args whose targets and
            // requester are all null, so they must handle null OldTarget and NewTarget.
            OnAfterNavigation(new MyModifiedHandlerArgs(this, null, null, null));
        }

       
    }

}
