// Growth of a statement beyond the plan years (UWertFrame.CreateSequence / UWertFrameSingle):
// sales and costs grow, investment and depreciation follow the quotas, interest follows the bank
// debt; the year's tax rate and distribution quota are written where the template has them.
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

        /// <summary>Whether the year's values are only assumptions (kept for the callers; the growth is the same).</summary>
        public bool calcAssumption;

        public AdvanceYear(double investitionszeitpunkt) { Investitionszeitpunkt = investitionszeitpunkt; }
        public AdvanceYear(double umsatzWachstumsrate, double kostenWachstumsrate, double ausschuettungsquote, double fkz, double steuersatz,
            double abschreibungsquote, double investitionsquoteGesamt, bool calcAssumption, double investitionszeitpunkt) : this(investitionszeitpunkt)
        {
            UmsatzWachstumsrate = umsatzWachstumsrate; KostenWachstumsrate = kostenWachstumsrate; this.ausschuettungsquote = ausschuettungsquote;
            this.fkz = fkz; this.steuersatz = steuersatz; this.abschreibungsquote = abschreibungsquote;
            this.investitionsquoteGesamt = investitionsquoteGesamt; this.calcAssumption = calcAssumption;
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
            Set(j, "umsatzerloese", Get(j, "umsatzerloese") * (1 + UmsatzWachstumsrate));
            foreach (var k in new[] { "materialaufwand", "personalaufwand", "sonstigeraufwand" })
                Set(j, k, Get(j, k) * (1 + KostenWachstumsrate));
            double investition = investitionsquoteGesamt * Get(j, "umsatzerloese");
            double abschreibung = abschreibungsquote * (Get(j, "sachanlagen") + investition * (1 - Investitionszeitpunkt));
            Set(j, "abschreibungen", abschreibung);
            Set(j, "sachanlagen", Get(j, "sachanlagen") + investition - abschreibung);
            Set(j, "zinsaufwendungen", fkz * Get(j, "verbindlichkeitenBanken"));
            Set(j, "steuersatz", steuersatz);
            Set(j, "ausschuettungsquote", ausschuettungsquote);
        }

        public bool IsEmpty() => false;
    }

    public static class WachstumsParameterExtension
    {
        /// <summary>Total investment quota of phase 1 (as UWertFrameSingle uses it).</summary>
        public static double investitionsquoteGesamt1(this WachstumsParameter w) => w.Investitionsquote1;
        /// <summary>Phase 2 (stationary): investment follows the depreciation rate (UWertFrameSingle).</summary>
        public static double investitionsquoteGesamt2(this WachstumsParameter w) => w.Abschreibungsquote2;
    }
}
