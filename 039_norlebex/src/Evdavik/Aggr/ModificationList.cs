using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;

namespace Evdavik.Aggr
{
    /// <summary>
    /// A named version of the planning: modifications (measures, interest rate, normaliser ...)
    /// applied in the order they were added. An entry added with a period range applies only to
    /// the plan periods in that range (e.g. the remaining costs of measures: 0,0 = first plan
    /// year only).
    /// </summary>
    public class ModificationList : IPeriodModification
    {
        class Entry
        {
            public IPeriodModification Modification;
            public int From = int.MinValue, To = int.MaxValue;
        }

        readonly List<Entry> m_list = new List<Entry>();

        public ModificationList(string name) { Name = name; }

        public string Name { get; set; }
        /// <summary>Display name of the version (e.g. translated "AlleMassnahmen"); the name when not set.</summary>
        public string Label { get => m_label ?? Name; set => m_label = value; }
        string m_label;
        /// <summary>The version's name as ID (used to name the computed sequence).</summary>
        public IDType<ModificationList> ID => (IDType<ModificationList>)Name;
        public int Count => m_list.Count;
        public IEnumerable<IPeriodModification> Modifications => m_list.Select(e => e.Modification);

        public void Add(IPeriodModification modification)
        {
            m_list.Add(new Entry { Modification = modification });
        }

        public void Add(IPeriodModification modification, int fromPeriod, int toPeriod)
        {
            m_list.Add(new Entry { Modification = modification, From = fromPeriod, To = toPeriod });
        }

        /// <summary>Applies the modifications meant for plan period <paramref name="period"/>.</summary>
        public void Apply(PropertyProvider year, ModificationContext context, int period)
        {
            foreach (var e in m_list)
                if (e.Modification != null && period >= e.From && period <= e.To)
                    e.Modification.Apply(year, context);
        }

        /// <summary>As a modification itself the list acts on the first plan period.</summary>
        public void Apply(PropertyProvider year, ModificationContext context) => Apply(year, context, 0);

        /// <summary>Applies the list to the plan year with index <paramref name="period"/> (fresh context).</summary>
        public void Apply(PropertyProvider year, int period = 0) => Apply(year, new ModificationContext(), period);

        /// <summary>Applies the list to consecutive plan years (index 0, 1, ...), sharing one context.</summary>
        public void Apply(IEnumerable<PropertyProvider> years)
        {
            var context = NewContext();
            var period = 0;
            foreach (var y in years) Apply(y, context, period++);
        }

        /// <summary>Applies the list to consecutive plan years (index 0, 1, ...) with the given context (e.g. a JASequence and its mix).</summary>
        public void Apply(IEnumerable<PropertyProvider> years, ModificationContext context)
        {
            var period = 0;
            foreach (var y in years) Apply(y, context, period++);
        }

        public bool IsEmpty() => m_list.All(e => e.Modification == null || e.Modification.IsEmpty());

        /// <summary>Mix the following Apply calls on whole sequences put into their context (ML.Mix; 042 sets one per instrument bundle).</summary>
        public void SetMix(int index) => m_mix = (teldarel.data.Mix)(1 << index);
        teldarel.data.Mix? m_mix;
        ModificationContext NewContext()
        {
            var c = new ModificationContext();
            if (m_mix.HasValue) c.Set(norlebex.Massnahmen.ML.Mix, m_mix.Value);
            return c;
        }

        public override string ToString() => Name;
    }
}

namespace Evdavik.Aggr
{
    /// <summary>Helpers for sequences of plan years (partial: others may add further helpers, e.g. AddAlternative).</summary>
    public static partial class JASequenceExtension
    {
        /// <summary>Applies a version's modifications to the plan years of a sequence (index 0, 1, ...).</summary>
        public static void Apply(ModificationList version, IEnumerable<PropertyProvider> sequence) => version.Apply(sequence);
    }
}
