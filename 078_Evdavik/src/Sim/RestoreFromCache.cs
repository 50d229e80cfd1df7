/*
 * An action that, each time it runs, restores the parameter's current simulation period from its
 * cache. ThreadLoop gives each period the matching cache that ThreadAlternative.SafeToCache
 * produced, and a null cache is rejected at construction.
 */
using System;
using Evdavik.Properties;

namespace Evdavik.Sim
{
    public class RestoreFromCache : IAction
    {
        readonly Competence m_competence;
        protected readonly ICache m_plancache;


        public RestoreFromCache(int thread , ICache cache)
        {
            if (cache == null)
                throw new ArgumentNullException();
            m_plancache = cache;
            m_competence = new Competence() { thread = thread };
        }

        ICompetence IAction.Competence => m_competence;
        void IAction.Action(ActionParameter param)
        {
            m_plancache.RestoreFromCache(param.simperiod); 
        }

        void IAction.Initialize(ActionParameter param)
        {
        }
    }
}
