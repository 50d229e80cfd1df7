/*
 * Holds a named target position with one or more target values and a violation direction, and
 * exposes it through ICustomCondition so it can be handled like other custom conditions. Name and
 * Verletzung raise PropertyChanged only when their value actually changes, while the Grenze setter
 * raises it on every set. Grenze is a single-value view over ZielWerte. Clone gives the copy its
 * own array, so changing one object's values does not affect the other.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Aggr;

namespace norlebex.Risiken.Zielwert
{
    using ConditionOperator = CustomCondition.ConditionOperator;
    [DebuggerDisplay("Zielposition {Name} {verletzung} {Grenze}")]
    public class Zielposition : INotifyPropertyChanged, ICustomCondition
    {
        private double[] zielWerte;

        private Zielverletzung verletzung;

        private string name;

        [XmlArray]
        public double[] ZielWerte
        {
            get
            {
                return zielWerte;
            }
            set
            {
                // No PropertyChanged is raised here, so listeners are not told when the array is
                // replaced directly.
                zielWerte = value;
            }
        }

        public Zielverletzung Verletzung
        {
            get
            {
                return verletzung;
            }
            set
            {
                if (verletzung != value)
                {
                    verletzung = value;
                    this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Verletzung"));
                }
            }
        }

        public string Name
        {
            get
            {
                return name;
            }
            set
            {
                if (name != value)
                {
                    name = value;
                    this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Name"));
                }
            }
        }

        public bool IsValid
        {
            get
            {
                // A null or zero-length array makes the position invalid, just as an empty name
                // does.
                if (!string.IsNullOrEmpty(Name) && ZielWerte != null)
                {
                    return ZielWerte.Length != 0;
                }

                return false;
            }
        }

        [XmlIgnore]
        public double Grenze
        {
            get
            {
                double result = 0.0;
                int? num = ZielWerte?.Length;
                // When ZielWerte is null, num is null, and the lifted comparison null != 0 is
                // true, so the HasValue check is what prevents indexing a null array; for {5, 7}
                // the result is 5.
                if (num != 0 && num.HasValue)
                {
                    result = ZielWerte[0];
                }

                return result;
            }
            set
            {
                // Any existing values are discarded, so setting Grenze to 3 on {5, 7} leaves {3}.
                ZielWerte = new double[1] { value };
                this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Grenze"));
            }
        }

        private string m_conditionName;

        public string ConditionName
        {
            get
            {
                // The name is built once, on the first read after Name becomes non-empty, with a
                // 32-digit hyphen-free GUID appended; later changes to Name do not alter it.
                if (m_conditionName == null && !string.IsNullOrEmpty(name))
                {
                    m_conditionName = "_CC_UI_" + Name + Guid.NewGuid().ToString("N");
                }

                return m_conditionName;
            }
            set
            {
                m_conditionName = value;
            }
        }

        double ICustomCondition.Add => Grenze;

        bool ICustomCondition.Conditional => false;

        ConditionOperator ICustomCondition.COperator
        {
            get
            {
                // More maps to Untergrenze and Less to Obergrenze; any other value yields Unknown.
                switch (Verletzung)
                {
                    case Zielverletzung.More:
                        return ConditionOperator.Untergrenze;
                    case Zielverletzung.Less:
                        return ConditionOperator.Obergrenze;
                    default:
                        return ConditionOperator.Unknown;
                }
            }
        }

        double ICustomCondition.Faktor => 0.0;

        string ICustomCondition.Position => Name;

        string ICustomCondition.Position2 => null;

        public event PropertyChangedEventHandler PropertyChanged;

        public Zielposition Clone()
        {
            // MemberwiseClone also copies m_conditionName and the event's handler list, so the
            // clone shares both with the original.
            Zielposition zielposition = (Zielposition)MemberwiseClone();
            if (zielposition.ZielWerte != null)
            {
                zielposition.ZielWerte = zielposition.ZielWerte.ToArray();
            }

            return zielposition;
        }

        public bool Equals(Zielposition zp)
        {
            if (this == zp)
            {
                return true;
            }

            // Names match ordinal and case-insensitively; ConditionName takes no part in equality.
            if (!string.Equals(Name, zp.Name, StringComparison.OrdinalIgnoreCase))
            {
                return false;
            }

            if (Verletzung != zp.Verletzung)
            {
                return false;
            }

            if (ZielWerte == null)
            {
                return zp.ZielWerte == null;
            }

            if (zp.ZielWerte == null)
            {
                return false;
            }

            // Values must match element by element in the same order.
            return ZielWerte.SequenceEqual(zp.ZielWerte);
        }
    }
}
