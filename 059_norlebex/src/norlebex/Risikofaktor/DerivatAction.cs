/*
 * Abstract simulation action that books a yearly payment into one position. Initialize must run
 * before Action: it resolves Wirkungsposition on the simulation template to an additive accessor,
 * and each Action call adds Zahlung for the current period into that accessor.
 */
using Evdavik.Sim;
using System;

namespace norlebex.Risikofaktor
{
    using norlebex.Divers;

    public abstract class DerivatAction : IAction
    {
        protected Evdavik.Properties.IAdd m_WirkungIndex;
        protected readonly string Wirkungsposition;
        protected readonly ICompetence m_Competence;
        public abstract double Zahlung(int year);

        protected DerivatAction(ICompetence competence, string Wirkungsposition)
        {
            this.Wirkungsposition = Wirkungsposition;
            m_Competence = competence;
        }

        #region IAction Member
        public ICompetence Competence
        {
            get
            {
                return m_Competence;
            }
        }
        public void Action(ActionParameter param)
        {
            // The year passed to Zahlung comes from the parameter read as RandomParameter.Period.
            // The amount is added, not assigned, at the simulation period.
            m_WirkungIndex.Add(param.simperiod, Zahlung(((Evdavik.Destiny.RandomParameter)param).Period));
        }

        public void Initialize(ActionParameter param)
        {
            // The accessor is looked up by position name. The 'as' cast leaves the field null when
            // the accessor is not an IAdd.
            m_WirkungIndex = param.SimTemplate.SafeAccessorOf<double>(Wirkungsposition) as Evdavik.Properties.IAdd;
        }
        #endregion
    }
}
