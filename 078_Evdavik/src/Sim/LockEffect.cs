/*
 * Effects that lock or unlock a named group during the regular stage. Each effect hands out one
 * cached action. That action's Initialize gets the group's lock from a ClassBasedTemplate, and its
 * Action locks or unlocks it for the current simulation period.
 */
using Evdavik.Properties;
using System;
using System.Diagnostics;

namespace Evdavik.Sim
{
    /// <summary>
    /// Erzeugt in der Regimeanalyse einen Unlock
    /// </summary>
    [DebuggerDisplay("UnlockEffect {m_name}")]
    public class UnlockAction : IAction, IFormattable
    {
        /// <summary>
        /// Set in Initialize; stays null when the template is not a ClassBasedTemplate.
        /// </summary>
        protected ILockable m_locker;
        protected readonly string m_name;

        public UnlockAction(string name)
        {
            m_name = name;
        }

        ICompetence IAction.Competence { get { return Competence.Any;} }

        void IAction.Action(ActionParameter param)
        {
            // Called without a null check, so Initialize must have found a locker before the first
            // Action.
            m_locker.Unlock(param.simperiod);
        }

        void IAction.Initialize(ActionParameter param)
        {
            var cbt = param.SimTemplate as ClassBasedTemplate;
            if(cbt!=null)
            {
                // An unknown group name ends initialization with an InvalidOperationException that
                // names the locker.
                m_locker = cbt.CreateGroupLock(m_name);
                if (m_locker == null)
                    throw new InvalidOperationException("Locker "+m_name+" not found");
            }
        }

        public override string ToString()
        {
            return "UnlockEffect "+m_name;
        }

        public string ToString(string format, IFormatProvider formatProvider)
        {
            return "UnlockEffect "+m_name;
        }
    }

    [DebuggerDisplay("LockEffect {m_name}")]
    public class LockAction : IAction, IFormattable
    {
        protected ILockable m_locker;
        protected string m_name;
        public LockAction(string name)
        {
            m_name = name;
        }

        ICompetence IAction.Competence { get { return Competence.Any; } }

        void IAction.Action(ActionParameter param)
        {
            // With no locker found (another template kind, or no name) this does nothing.
            m_locker?.Lock(param.simperiod);
        }

        void IAction.Initialize(ActionParameter param)
        {
            var cbt = param.SimTemplate as ClassBasedTemplate;
            // a LockEffect without LockName (055 DravonixFrame) names no group: nothing to lock
            if (cbt != null && m_name != null)
            {
                m_locker = cbt.CreateGroupLock(m_name);
                if (m_locker == null)
                    throw new InvalidOperationException("Locker "+m_name+" not found");
            }
        }
        public string ToString(string format, IFormatProvider formatProvider)
        {
            return "LockEffect "+m_name;
        }
    }

    [DebuggerDisplay("LockEffect {LockName}")]
    public class LockEffect : Effect
    {
        private IAction m_action;

        public string LockName { get; set; }

        public override IAction CreateStagedAction(ActionCreateParam param)
        {
            // Only the regular stage gets an action, and the same LockAction instance is returned
            // on every later call. It is built with LockName as it was at the first call, so later
            // changes to LockName do not reach it.
            if (param.stage == StageID.regular)
                return m_action ?? (m_action = new LockAction(LockName));
            else
                return null;
        }
    }

    [DebuggerDisplay("UnlockEffect {LockName}")]
    public class UnlockEffect : Effect
    {
        private IAction m_action;
        public string LockName { get; set; }

        public override IAction CreateStagedAction(ActionCreateParam param)
        {
            // Same caching as LockEffect: one UnlockAction per effect, for the regular stage only;
            // every other stage gets null.
            if (param.stage == StageID.regular)
                return m_action ?? (m_action = new UnlockAction(LockName));
            else
                return null;
        }
    }
}
