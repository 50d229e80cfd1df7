/*
 * An action that calls Reset on the parameter's ml collection each time it runs. Its competence
 * names only a thread, and it needs no initialization.
 */
using System;

namespace Evdavik.Sim
{
    public class MultiplierReset : IAction
    {
        readonly Competence m_competence;

        public MultiplierReset(int thread)
        {
            m_competence = new Competence() { thread = thread };
        }

        ICompetence IAction.Competence => m_competence;

        void IAction.Action(ActionParameter param)
        {
            param.ml.Reset();
        }

        void IAction.Initialize(ActionParameter param)
        {
        }
    }
}
