/*
 * An action that calls Reset on the parameter's al collection every time it runs. Its competence
 * names only a thread, and its Initialize does nothing.
 */
using System;

namespace Evdavik.Sim
{
    public class AdderReset : IAction
    {
        readonly Competence m_competence;

        public AdderReset(int thread)
        {
            m_competence = new Competence() { thread = thread };
        }

        #region IAction Members

        ICompetence IAction.Competence => m_competence;
        void IAction.Action(ActionParameter param)
        {
            param.al.Reset();
        }

        void IAction.Initialize(ActionParameter param)
        {
        }
        #endregion
    }
}
