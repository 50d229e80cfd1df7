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

    /// <summary>
    /// The expected value of the triangular adjustments as a plan modification (document member
    /// "VC.DREIECK.ERWARTUNGSWERT"): every position a fluctuation acts on (Wirkungsdefinition of the
    /// JA configuration) grows by its share of (minimum + mode + maximum) / 3; nothing while Disabled.
    /// </summary>
    public class SaniAnpassungenErwartungswert : IPeriodModification
    {
        readonly SaniAnpassungen m_a;
        public SaniAnpassungenErwartungswert(SaniAnpassungen a) { m_a = a; }

        public void Apply(PropertyProvider year, ModificationContext context)
        {
            if (IsEmpty()) return;
            var wd = Evdavik.Services._AggrServicesExtension.JAConfig(Evdavik.Services._CentralServices.Catalog(Central.Instance))?.Wirkungsdefinition;
            foreach (var an in m_a.anpassungen)
            {
                double e = (an.minimum + an.normal + an.maximum) / 3;
                var def = wd?.schwankungen?.FirstOrDefault(x => string.Equals(x.NameText, an.MemberName, System.StringComparison.OrdinalIgnoreCase));
                if (e == 0 || def?.wirkungen == null) continue;
                foreach (var w in def.wirkungen)
                {
                    var acc = year.Template.AccessorOf<double>(w.Position);
                    if (acc != null && acc.Writeable) year[acc] *= 1 + e * w.Faktor;
                }
            }
        }

        public bool IsEmpty() => m_a == null || m_a.Disabled || m_a.anpassungen.All(x => x.minimum + x.normal + x.maximum == 0);
    }

    /// <summary>Computes "VC.DREIECK.ERWARTUNGSWERT" from the document's adjustments (Basics.DREIECK).</summary>
    public class SaniAnpassungenErwartungswertMember : Evdavik.Documents.IComputedMember<IPeriodModification>
    {
        Evdavik.Documents.FastWrap<SaniAnpassungen> m_a;
        public void SetDocument(Evdavik.Documents.IDocument doc) => m_a = Basics.DREIECK.Wrap(doc);
        public IPeriodModification Compute() => new SaniAnpassungenErwartungswert(m_a.Content);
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
