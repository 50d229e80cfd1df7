/*
 * Feeds preset values into the random samplers at the start of every period. For each dispenser,
 * the sampler at its index takes the vote for the current period. Samplers with no vote under the
 * dispenser's name are reset, and samplers that are not IDoubleSampler are left untouched.
 */
using System;

using Evdavik.Destiny;

using Evdavik;

namespace norlebex.Risiken
{
    public class DestinyVoted : Destiny
    {
        public Voting m_values;
        public DestinyVoted(Voting values,DestinyComposer composer): base(composer)
        {
            m_values = values;
        }

        public override void StartLoop(RandomParameter param)
        {
        }
        public override void StartPeriod(RandomParameter param)
        {

            for (int r = 0; r < m_rn.Length; ++r)
            {
                Dispenser dispenser = m_rn[r];

                var sampler = param.CurrentPoll.RandomSample[dispenser.Index] as IDoubleSampler;
                if (sampler == null)
                    continue;
                if (!m_values.votes.Contains(dispenser.Name))
                {
                    sampler.Reset();
                    continue;
                }

                sampler.number = m_values.votes[dispenser.Name].values[param.Period];
            }

        }





    }
}
