// Growth of a statement beyond the plan years (UWertFrame.CreateSequence / UWertFrameSingle):
// sales and costs grow, investment and depreciation follow the quotas, interest follows the bank
// debt; the year's tax rate and distribution quota are written where the template has them.
using System.Linq;
using Evdavik.Aggr;
using Evdavik.Properties;

namespace norlebex.UWert
{
    /// <summary>Identifies a kind of alternative of the UWert simulation (measures, over-indebtedness compensation).</summary>
    public sealed class AltID { }

    public class AdvanceYear : IPeriodModification
    {
        /// <summary>Share of the year before the investment is made (0 = at the start: a full year's depreciation).</summary>
        public readonly double Investitionszeitpunkt;
        public double UmsatzWachstumsrate, KostenWachstumsrate, fkz, steuersatz, ausschuettungsquote, abschreibungsquote, investitionsquoteGesamt;
        public bool TVPeriod;

        /// <summary>The positions Apply writes (the claim list of the run's growth); fixed assets are the kinds of Sachanlagen.</summary>
        public static readonly string[] Positions = { "Umsatz", "Material", "Personal", "Sonstiges", "Abschreibungen", "immobileSA", "mobileSA", "andereAnlagen", "Zinsaufwand" };
        static readonly string[] Sachanlagen = { "immobileSA", "mobileSA", "andereAnlagen" };

        public AdvanceYear(double investitionszeitpunkt) { Investitionszeitpunkt = investitionszeitpunkt; }
        /// <summary>The callers pass the growth as factors (1 + rate, ReportAdjustierung) and whether the year is of phase 2 (the terminal value's).</summary>
        public AdvanceYear(double umsatzWachstumsfaktor, double kostenWachstumsfaktor, double ausschuettungsquote, double fkz, double steuersatz,
            double abschreibungsquote, double investitionsquoteGesamt, bool tvPeriod, double investitionszeitpunkt) : this(investitionszeitpunkt)
        {
            UmsatzWachstumsrate = umsatzWachstumsfaktor - 1; KostenWachstumsrate = kostenWachstumsfaktor - 1; this.ausschuettungsquote = ausschuettungsquote;
            this.fkz = fkz; this.steuersatz = steuersatz; this.abschreibungsquote = abschreibungsquote;
            this.investitionsquoteGesamt = investitionsquoteGesamt; TVPeriod = tvPeriod;
        }

        static bool Has(PropertyProvider j, string pos)
        {
            var t = j.Template.GetTemplate(pos);
            return t != null && t.Writeable;
        }
        static double Get(PropertyProvider j, string pos) => j.Template.GetTemplate(pos) != null ? j[pos] : 0.0;
        static void Set(PropertyProvider j, string pos, double v) { if (Has(j, pos)) j[pos] = v; }

        public void Apply(PropertyProvider j, ModificationContext context)
        {
            Set(j, "Umsatz", Get(j, "Umsatz") * (1 + UmsatzWachstumsrate));
            foreach (var k in new[] { "Material", "Personal", "Sonstiges" })
                Set(j, k, Get(j, k) * (1 + KostenWachstumsrate));
            double sachanlagen = Sachanlagen.Sum(k => Get(j, k));
            // phase 2 passes the depreciation rate: the investment follows the fixed assets; phase 1's quota is of the sales
            double investition = investitionsquoteGesamt * (TVPeriod ? sachanlagen : Get(j, "Umsatz"));
            double abschreibung = abschreibungsquote * (sachanlagen + investition * (1 - Investitionszeitpunkt));
            Set(j, "Abschreibungen", abschreibung);
            // each kind of fixed assets takes its share of investment - depreciation (without fixed assets, mobileSA all)
            foreach (var k in Sachanlagen)
                Set(j, k, Get(j, k) + (investition - abschreibung) * (sachanlagen != 0 ? Get(j, k) / sachanlagen : k == "mobileSA" ? 1 : 0));
            Set(j, "Zinsaufwand", fkz * Get(j, "verbindlichkeitenBanken"));
            Set(j, "steuersatz", steuersatz);
            Set(j, "ausschuettungsquote", ausschuettungsquote);
        }

        public bool IsEmpty() => false;
    }

    public static class WachstumsParameterExtension
    {
        /// <summary>Total investment quota of phase 1 (as UWertFrameSingle uses it).</summary>
        public static double investitionsquoteGesamt1(this WachstumsParameter w) => w.Investitionsquote1;
        /// <summary>Phase 2 (stationary): investment follows the depreciation rate, a quota of the fixed assets (Apply with TVPeriod, UWertFrameSingle).</summary>
        public static double investitionsquoteGesamt2(this WachstumsParameter w) => w.Abschreibungsquote2;
    }
}
