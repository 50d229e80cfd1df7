using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;
using norlebex.Jitter;
using teldarel.data;

namespace Evdavik.Aggr
{
    /// <summary>
    /// Correlated growth of a statement: every fluctuation of the JA configuration has a factor
    /// (1 = unchanged); growing a statement multiplies each position a fluctuation acts on by
    /// that fluctuation's factor.
    /// </summary>
    public class KorrelatedGrowth
    {
        readonly SchwankungsDefinition[] m_schwankungen;
        readonly Dictionary<StringID<Fluct>, double> m_faktoren = new Dictionary<StringID<Fluct>, double>();
        public PlanParameter PlanParameter { get; }

        public KorrelatedGrowth(PlanParameter pp, IEnumerable<SchwankungsDefinition> schwankungen)
        {
            PlanParameter = pp;
            m_schwankungen = (schwankungen ?? Enumerable.Empty<SchwankungsDefinition>()).Where(s => s?.name != null).ToArray();
        }

        /// <summary>Growth over the fluctuations of the loaded JA configuration.</summary>
        public static KorrelatedGrowth Create(PlanParameter pp)
        {
            return new KorrelatedGrowth(pp, teldarel.MJPlanung.JAConfig.Instance.Wirkungsdefinition?.schwankungen);
        }

        /// <summary>All factors back to 1.</summary>
        public void Reset() { m_faktoren.Clear(); }

        public void SetFaktor(StringID<Fluct> schwankung, double faktor) { m_faktoren[schwankung] = faktor; }

        public double GetFaktor(StringID<Fluct> schwankung)
        {
            return m_faktoren.TryGetValue(schwankung, out double f) ? f : 1;
        }

        /// <summary>The fluctuation acting on the position, null when none does.</summary>
        public StringID<Fluct> ContainsPosition(string position)
        {
            return m_schwankungen.FirstOrDefault(s => s.wirkungen != null &&
                s.wirkungen.Any(w => string.Equals(w.Position, position, StringComparison.OrdinalIgnoreCase)))?.name;
        }

        public StringID<Fluct> ContainsPosition(IDType<Prop> position) { return ContainsPosition(position.Name); }

        /// <summary>
        /// True when the position can be written on its own: no fluctuation acts on it, or its
        /// fluctuation acts on this position only.
        /// </summary>
        public bool UniqueWritablePosition(IDType<Prop> position, bool bWritable)
        {
            var s = ContainsPosition(position);
            if (s == null) return true;
            return m_schwankungen.First(x => x.name == s).wirkungen.Length == 1;
        }

        IEnumerable<KeyValuePair<string, double>> Changes()
        {
            foreach (var s in m_schwankungen)
            {
                double f = GetFaktor(s.name);
                if (f == 1 || s.wirkungen == null) continue;
                foreach (var w in s.wirkungen)
                    yield return new KeyValuePair<string, double>(w.Position, f);
            }
        }

        /// <summary>Multiplies every position of a fluctuation with a factor other than 1.</summary>
        public void Grow(PropertyProvider period)
        {
            foreach (var c in Changes().ToList())
                if (period.Template.HasTemplate(c.Key))
                    period.GrowItem(c.Key, c.Value);
        }

        /// <summary>As Grow, with an addition for positions whose base is 0.</summary>
        public void GrowWithAddition(PropertyProvider period, double addition)
        {
            foreach (var c in Changes().ToList())
                if (period.Template.HasTemplate(c.Key))
                    period.GrowItemWithAddition(c.Key, c.Value, addition);
        }
    }
}
