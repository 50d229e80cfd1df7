/*
 * Supplies past values of one named double position. The value before the first period is buffered
 * at construction, and later periods are read from the alternative's simulated periods through an
 * accessor taken from a template.
 */
using Evdavik.Properties;
using System;

namespace Evdavik.Sim
{
    public class HistoryAccessorBuffered : IHistory
    {
        protected double prevperiodvalue;
        protected IPropertyAccessor<double> m_acc;
        protected string membername;
        public HistoryAccessorBuffered(string membername, double vorjahr)
        {
            if (membername == null)
                throw new ArgumentNullException("Membername on HistoryAccessorBuffered");

            this.membername = membername;
            prevperiodvalue = vorjahr;
        }

        public void InitializeFromTemplate(IReadonlyTemplate template)
        {
            m_acc = template.SafeAccessorOf<double>(membername);
        }

        string IHistory.name { get { return membername; } }
        public double GetHistoricValue(int period,ActionParameter param)
        {
            // Period -1 stands for the year before the simulation and returns the buffered value.
            // Any other period needs InitializeFromTemplate to have run, so that m_acc is set.
            if (period == -1)
                return prevperiodvalue;
            else
                return param.alt.simperiods[period][m_acc];
        }
    }
}
