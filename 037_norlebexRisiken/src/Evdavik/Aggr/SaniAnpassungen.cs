using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Properties;

namespace Evdavik.Aggr
{
    /// <summary>Triangular adjustment of a plan position (relative minimum, mode, maximum) for one fluctuation.</summary>
    public class SaniAnpassung
    {
        [XmlIgnore] public StringID<norlebex.Jitter.Fluct> member;
        /// <summary>The fluctuation name as stored.</summary>
        [XmlAttribute("member")]
        public string MemberName
        {
            get => member?.Name;
            set => member = string.IsNullOrEmpty(value) ? null : StringID<norlebex.Jitter.Fluct>.Create(value);
        }
        public double minimum, normal, maximum;
    }

    /// <summary>
    /// Triangular adjustments by fluctuation name (document member Basics.DREIECK; the third argument
    /// of the risk-matrix expressions). Reading a name not yet stored adds an empty adjustment.
    /// </summary>
    public class SaniAnpassungen : INotifyPropertyChanged
    {
        [XmlElement("Anpassung")] public List<SaniAnpassung> anpassungen = new List<SaniAnpassung>();

        public event PropertyChangedEventHandler PropertyChanged;

        bool m_disabled;
        /// <summary>The adjustments are switched off (plan adjustment form: "unsafe disabled").</summary>
        public bool Disabled
        {
            get => m_disabled;
            set { if (m_disabled == value) return; m_disabled = value; OnChanged(nameof(Disabled)); }
        }

        [XmlIgnore]
        public SaniAnpassung this[string name]
        {
            get
            {
                var a = anpassungen.FirstOrDefault(x => string.Equals(x.MemberName, name, System.StringComparison.OrdinalIgnoreCase));
                if (a == null) anpassungen.Add(a = new SaniAnpassung { MemberName = name });
                return a;
            }
            set
            {
                anpassungen.RemoveAll(x => string.Equals(x.MemberName, name, System.StringComparison.OrdinalIgnoreCase));
                if (value != null) { if (value.member == null) value.MemberName = name; anpassungen.Add(value); }
                OnChanged(name);
            }
        }

        [XmlIgnore]
        public SaniAnpassung this[StringID<norlebex.Jitter.Fluct> member]
        {
            get => this[member.Name];
            set => this[member.Name] = value;
        }

        protected void OnChanged(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
    }
}

namespace teldarel.data
{
    public partial class PlanParameter
    {
        /// <summary>Standard deviation of the normal part of the planning uncertainty of a fluctuation (0: none).</summary>
        public double normalverteilt(string name)
            => Planungsunsicherheiten.FirstOrDefault(x => string.Equals(x.name, name, System.StringComparison.OrdinalIgnoreCase) && x.period == 0)?.Normal ?? 0.0;
    }
}
