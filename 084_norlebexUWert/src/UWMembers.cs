// Document members of the UWert extension: the alternative names,
// the result labels of the valuation's own results and the measures' period modifications.
using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Framework.Simulation;
using Evdavik.Formatting;
using Evdavik.Properties;
using norlebex.Massnahmen;
using teldarel.data;
using Massnahme = norlebex.Massnahmen.Massnahme;

namespace norlebex.UWert
{
    /// <summary>Alternatives of the valuation: 0 = plan without measures, 1 = with measures, further ones = measure mixes.</summary>
    public class AlternativeNamingUwert : IAlternativeLabel, IComputedMember<IAlternativeLabel>
    {
        public string NumberToName(int number, FormatGrading grading)
        {
            switch ((UWertAlternative)number)
            {
                case UWertAlternative.OhneMassnahmen: return "Ohne Maßnahmen";
                case UWertAlternative.MitMassnahmen: return "Mit Maßnahmen";
                default: return "Mix " + number;
            }
        }
        public int DefaultCount => 2;
        IAlternativeLabel IComputedMember<IAlternativeLabel>.Compute() => this;
        void IComputedMember<IAlternativeLabel>.SetDocument(IDocument doc) { }
    }

    /// <summary>Labels of the results the valuation simulation adds (terminal price, split risk amount, risk profile); other names are left to the owner.</summary>
    public class EndwertPreisNamer : IResultPositionLabel
    {
        static readonly Dictionary<string, string> s_labels = new Dictionary<string, string>
        {
            { Positionen.EndwertPreis, "Endwert (Preis)" }, { Positionen.Exitpreis, "Exitpreis" },
            { Positionen.RMSplitted, "Risikomenge (Splitjahr)" }, { Positionen.Risikoprofil, "Risikoprofil" },
        };
        readonly IResultPositionLabel m_owner;
        public EndwertPreisNamer(IResultPositionLabel owner) { m_owner = owner; }
        public string PositionLabel(string name, FormatGrading grading) => s_labels.TryGetValue(name, out var l) ? l : null;
        public numberstyle PositionStyle(string name) => numberstyle.currency;
        public INumberFormat<double> PositionFormatter(string name, FormatGrading grading) =>
            s_labels.ContainsKey(name) ? m_owner?.PositionFormatter("umsatzerloese", grading) : null;
        public IEnumerable<IDisplayPosition> SuggestedStructure() => Enumerable.Empty<IDisplayPosition>();
    }

    /// <summary>Keys of the modification context the normalisation reads.</summary>
    public static class NormalizerContext
    {
        public static readonly Key<ModificationContext, double> ImpliziterZinssatz = new Key<ModificationContext, double>("ImpliziterZinssatz");
    }

    /// <summary>
    /// Applies the measures of the context's mix to a plan year: the quotas scale sales, costs and
    /// working capital; the cost change (after tax) and the equity change are financed by the bank,
    /// whose interest is booked at the debt rate.
    /// </summary>
    public class MassnahmenModificationUW : MassnahmenModification
    {
        readonly double m_steuersatz, m_fkzins;
        readonly PlanParameter m_pp;
        readonly FKZinsTyp m_zinstyp;
        public MassnahmenModificationUW(Massnahmeinventar mi, double steuersatz, double fkzins, PlanParameter pp, FKZinsTyp zinstyp) : base(mi)
        {
            m_steuersatz = steuersatz; m_fkzins = fkzins; m_pp = pp; m_zinstyp = zinstyp;
        }
        static void Scale(PropertyProvider j, string pos, double q)
        {
            if (q != 1.0 && j.Template.GetTemplate(pos) != null) j[pos] *= q;
        }
        static void Add(PropertyProvider j, string pos, double v)
        {
            if (v != 0.0 && j.Template.GetTemplate(pos) != null) j[pos] += v;
        }
        public override void Apply(PropertyProvider j, ModificationContext context)
        {
            if (m_inventar == null) return;
            var mix = context != null && context.ContainsKey(ML.Mix.ID) ? context.Get(ML.Mix) : Mix.MBK;
            Massnahme m = m_inventar.QuotenSumme(0, mix);
            if (m.IsEmpty) return;
            double vorher = Get(j, "umsatzerloese") - Get(j, "materialaufwand") - Get(j, "personalaufwand") - Get(j, "sonstigeraufwand");
            Scale(j, "umsatzerloese", m.umsatzquote);
            Scale(j, "materialaufwand", m.materialkostenquote);
            Scale(j, "personalaufwand", m.personalkostenquote);
            Scale(j, "sonstigeraufwand", m.sonstigekostenquote);
            foreach (var sa in new[] { "immobileSA", "mobileSA" }) Scale(j, sa, m.sachanlagenquote);
            Scale(j, "vorratsvermoegen", m.vorratsvermoegenquote);
            Scale(j, "forderungen", m.forderungenlulquote);
            Scale(j, "verbindlichkeitenLuL", m.verbindlichkeitenlulquote);
            double nachher = Get(j, "umsatzerloese") - Get(j, "materialaufwand") - Get(j, "personalaufwand") - Get(j, "sonstigeraufwand");
            // the result change after tax plus the equity change reduces (or adds to) the bank debt
            double finanzierung = (nachher - vorher) * (1 - m_steuersatz) + m.eigenkapitalaenderung - m.Restkosten;
            Add(j, "eigenkapital", m.eigenkapitalaenderung);
            Add(j, "aoaufwendungen", m.Restkosten);
            Add(j, "verbindlichkeitenBanken", -finanzierung);
            if (m_zinstyp == FKZinsTyp.manuell) Add(j, "zinsaufwendungen", -finanzierung * m_fkzins);
        }
        static double Get(PropertyProvider j, string pos) => j.Template.GetTemplate(pos) != null ? j[pos] : 0.0;
        public override bool IsEmpty() => m_inventar == null || m_inventar.QuotenSumme(0, Mix.MBK).IsEmpty;
    }

    /// <summary>Normalisation after the measures: the balance sheet is closed by the bank debt (assets minus equity and other liabilities).</summary>
    public class MassnahmenModificationNormalizeUW : IPeriodModification
    {
        public void Apply(PropertyProvider j, ModificationContext context)
        {
            if (j.Template.GetTemplate("bilanzsumme") == null || j.Template.GetTemplate("verbindlichkeitenBanken") == null) return;
            double passiva = j["eigenkapital"] + j["verbindlichkeitenBanken"] + (j.Template.GetTemplate("verbindlichkeitenLuL") != null ? j["verbindlichkeitenLuL"] : 0.0);
            double luecke = j["bilanzsumme"] - passiva;
            if (luecke != 0.0) j["verbindlichkeitenBanken"] += luecke;
        }
        public bool IsEmpty() => false;
    }
}
