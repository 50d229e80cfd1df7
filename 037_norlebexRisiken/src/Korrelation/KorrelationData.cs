using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Formatting;
using teldarel.data;

namespace teldarel.data
{
    /// <summary>Correlation coefficients between planning uncertainties, stored by the pair of names.</summary>
    [Serializable]
    public class Korrelationen
    {
        public List<Eintrag> Werte = new List<Eintrag>();

        [Serializable]
        public class Eintrag
        {
            public string a, b;
            public double wert;
        }

        Eintrag Find(string a, string b) => Werte.FirstOrDefault(e =>
            (string.Equals(e.a, a, StringComparison.OrdinalIgnoreCase) && string.Equals(e.b, b, StringComparison.OrdinalIgnoreCase)) ||
            (string.Equals(e.a, b, StringComparison.OrdinalIgnoreCase) && string.Equals(e.b, a, StringComparison.OrdinalIgnoreCase)));

        /// <summary>The coefficient of the pair (either order); 0 when none is stored.</summary>
        public double Get(string a, string b) => Find(a, b)?.wert ?? 0.0;

        public void Set(string a, string b, double wert)
        {
            var e = Find(a, b);
            if (e == null) Werte.Add(new Eintrag { a = a, b = b, wert = wert });
            else e.wert = wert;
        }
    }

    public partial class PlanParameter
    {
        /// <summary>Correlations between the planning uncertainties (by fluctuation name).</summary>
        public Korrelationen Korrelation { get; set; } = new Korrelationen();
    }
}

namespace norlebex.Risiken
{
    /// <summary>
    /// The correlation matrix over a set of planning uncertainties for editing: [i, j] reads and
    /// writes the stored coefficient of columns i and j (1 on the diagonal).
    /// </summary>
    public class KorrelationData
    {
        public class Column
        {
            public Column(string name, string label) { Name = name; Label = label; }
            public string Name { get; }
            public string Label { get; }
        }

        private readonly Column[] m_columns;
        private readonly Korrelationen m_store;

        public KorrelationData(IEnumerable<Column> columns, Korrelationen store)
        {
            m_columns = (columns ?? Enumerable.Empty<Column>()).ToArray();
            m_store = store ?? new Korrelationen();
        }

        public int Count => m_columns.Length;
        public string[] Label => m_columns.Select(c => c.Label).ToArray();
        public string GetLabel(int i) => m_columns[i].Label;
        public INumberConvertible<double> Format { get; set; } = teldarel.common.currency.general;

        public double this[int i, int j]
        {
            get => i == j ? 1.0 : m_store.Get(m_columns[i].Name, m_columns[j].Name);
            set { if (i != j) m_store.Set(m_columns[i].Name, m_columns[j].Name, value); }
        }

        /// <summary>True when the matrix is not positive definite (no Cholesky decomposition).</summary>
        public bool NonInvertible
        {
            get
            {
                int n = Count;
                var l = new double[n, n];
                for (int i = 0; i < n; i++)
                    for (int j = 0; j <= i; j++)
                    {
                        double sum = this[i, j];
                        for (int k = 0; k < j; k++) sum -= l[i, k] * l[j, k];
                        if (i == j)
                        {
                            if (sum <= 1e-12) return true;
                            l[i, i] = Math.Sqrt(sum);
                        }
                        else l[i, j] = sum / l[j, j];
                    }
                return false;
            }
        }
    }
}
