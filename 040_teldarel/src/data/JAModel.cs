using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Properties;

namespace teldarel.data
{
    /// <summary>Document members of the annual-statement model.</summary>
    public static class JA
    {
        public static readonly DocMbr<Jahresabschluesse> ISTJAHRESABSCHLUESSE = "TELDAREL.IstJAe";
        public static readonly DocMbr<Jahresabschluesse> PLANJAHRESABSCHLUESSE = "TELDAREL.PlanJAe";
        public static readonly DocMbr<PlanParameter> PLANPARAMETER = "TELDAREL.PlanParameter";
        public static readonly DocMbr<JAParameter> JAPARAMETER = "TELDAREL.JAParameter";
        public static readonly DocMbr<IJAManager> MANAGER = teldarel.uprofil.data.JAManager.MemberName;
    }

    /// <summary>An amount with its standard deviation (e.g. a foreign-currency balance).</summary>
    public class WertMitStdAbw
    {
        [XmlAttribute] public double wert;
        [XmlAttribute] public double StdAbw;
        /// <summary>AR(1) parameter of the balance's fluctuation over the years.</summary>
        [XmlAttribute] public double ARParam;
        /// <summary>Currency of the balance (foreign-currency line of the uncertainty editor).</summary>
        [XmlAttribute] public string waehrung;
    }

    /// <summary>
    /// Statement parameters of a document: the values of the parameter template (e.g.
    /// BereinigungIMM); the parameters (JAManager.param) of its statements.
    /// </summary>
    public class JAParameter : PropertyProvider { }

    /// <summary>
    /// Plan parameters of a document: the settings of the planning (foreign currencies, credit
    /// limit, variable shares, comparison years).
    /// </summary>
    public partial class PlanParameter
    {
        /// <summary>Position that carries foreign-currency effects (empty: none).</summary>
        public static string Fremdwaehrungsposition = "aoaufwendungen";

        public string Comment { get; set; }
        public string waehrung1 { get; set; }
        public string waehrung2 { get; set; }
        public WertMitStdAbw Saldo1 { get; set; } = new WertMitStdAbw();
        public WertMitStdAbw Saldo2 { get; set; } = new WertMitStdAbw();
        public double maxkreditrahmen { get; set; }
        public double maxlimi { get; set; }
        public bool UseNegVariablerAnteil { get; set; }
        public VarAnteile PosVariableAnteile { get; set; }
        public VarAnteile NegVariableAnteile { get; set; }
        /// <summary>Intertemporal processes of the fluctuations (set from the AC parameters after loading).</summary>
        public norlebex.Jitter.ARProcesse Prozesse { get; set; }
        public DateTime CompareYear1 { get; set; }
        public DateTime CompareYear2 { get; set; }

        public bool Waehrung1Empty() { return string.IsNullOrEmpty(waehrung1); }
        public bool Waehrung2Empty() { return string.IsNullOrEmpty(waehrung2); }
    }

    /// <summary>Works on a copy ("alternative") of a statement so the original stays unchanged.</summary>
    public class JAAlternativeManager
    {
        public Jahresabschluss Original { get; }
        public Jahresabschluss Alternative { get; }

        public JAAlternativeManager(string name, Jahresabschluss original, IPropertyProviderCreator template) : this(original, template) { Name = name; }
        public string Name { get; }

        public JAAlternativeManager(Jahresabschluss original, IPropertyProviderCreator template = null)
        {
            Original = original;
            Alternative = (Jahresabschluss)original.CreateCopy(template);
            Alternative.enddate = original.enddate;
            Alternative.SetJAManager(original.JAManager, original.Vorjahr, original.Vorjahr == null);
        }
    }

    public enum SingleTestResult { None, Single, Multiple }

    public static class SingleTestExtension
    {
        /// <summary>Whether the sequence has no, exactly one or several elements; first gets the first one.</summary>
        public static SingleTestResult FirstAndOnly<T>(this IEnumerable<T> items, out T first)
        {
            first = default(T);
            using (var e = items.GetEnumerator())
            {
                if (!e.MoveNext()) return SingleTestResult.None;
                first = e.Current;
                return e.MoveNext() ? SingleTestResult.Multiple : SingleTestResult.Single;
            }
        }
    }
}

namespace Evdavik.Services
{
    using teldarel.data;

    public static partial class _AggrServicesExtension
    {
        public static Jahresabschluesse IstJahresabschluesse(this IReadonlyDoc doc) { return doc.Get(JA.ISTJAHRESABSCHLUESSE); }
        public static Jahresabschluesse PlanJahresabschluesse(this IReadonlyDoc doc) { return doc.Get(JA.PLANJAHRESABSCHLUESSE); }
        public static PlanParameter PlanParameter(this IReadonlyDoc doc) { return doc.Get(JA.PLANPARAMETER); }
        public static JAParameter JAParameter(this IReadonlyDoc doc) { return doc.Get(JA.JAPARAMETER); }
    }
}

namespace teldarel.data
{
    /// <summary>Warning thresholds of a monitored key figure: yellow/green and red/yellow boundary.</summary>
    public class KennzahlenUeberwachung
    {
        public double yellowgreen { get; set; }
        public double redyellow { get; set; }
    }
}
