/*
 * Registers multiplier positions against one template, creating each Multiplier when its name is
 * first seen, and claims the positions that all registered multipliers write.
 */
using System;
using Evdavik.Properties;
using System.CodeDom.Compiler;
using Evdavik.Sim;

namespace Evdavik.Sim
{
    public sealed class PrepareMultiplierList: PreparationList<Multiplier>
    {
        readonly ProviderTemplate m_template;

        public PrepareMultiplierList(ProviderTemplate template)
        {
            m_template = template;
            // The field is assigned first, but a null template still throws before the object can
            // be used.
            if (template == null)
                throw new ArgumentNullException();
        }

        protected override Multiplier RegisterNew(IPosition position)
        {
            return MultiplierList.CreateMultiplier(position, m_template, m_template);
        }

        /// <summary>
        /// Builds a multiplier for the template without registering it, so it gets no index and is
        /// not included in Claim.
        /// </summary>
        public Evdavik.Sim.Multiplier CreateNew(IPosition position)
        {
            return RegisterNew(position);
        }

        public void Dump(IndentedTextWriter writer)
        {
            writer.WriteLine("Multiplier-Definition [ Nr: Zielposition=Real Multiplizierte Position]");
        }

        public void Claim(EffectedPositions ep)
        {
            foreach (Multiplier item in m_items)
                item.Claim(ep);
        }
    }
}
