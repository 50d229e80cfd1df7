using System.Collections.Generic;
using Evdavik.Properties;

namespace Evdavik.Aggr
{
    /// <summary>
    /// A change applied to the values of one period (e.g. a measure, a normalisation), with
    /// shared settings in the context.
    /// </summary>
    public interface IPeriodModification
    {
        void Apply(PropertyProvider year, ModificationContext context);
        /// <returns>true if Apply changes nothing</returns>
        bool IsEmpty();
    }

    /// <summary>
    /// Settings shared by the modifications applied to a sequence of periods: the alternative
    /// (scenario) and typed values by key.
    /// </summary>
    public class ModificationContext
    {
        readonly Dictionary<IDType<ModificationContext>, object> m_values = new Dictionary<IDType<ModificationContext>, object>();

        public int Alternative { get; set; }

        public void Set<T>(Key<ModificationContext, T> key, T value)
        {
            m_values[key.ID] = value;
        }

        /// <returns>the value set under <paramref name="key"/>, default(T) when none</returns>
        public T Get<T>(Key<ModificationContext, T> key)
        {
            return m_values.TryGetValue(key.ID, out var value) ? (T)value : default(T);
        }

        public bool ContainsKey(IDType<ModificationContext> id) => m_values.ContainsKey(id);

        /// <summary>A double value by key name (e.g. "ImpliziterZinssatz"; 040 SensitivitaetsAnalyse); 0 when none is set.</summary>
        public double this[string name]
        {
            get => Get(new Key<ModificationContext, double>(name));
            set => Set(new Key<ModificationContext, double>(name), value);
        }
    }
}
