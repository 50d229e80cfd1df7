// The payment base of the valuation (which plan position is discounted and how) and the
// per-alternative payment series built from it.
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;
using Investigator;

namespace norlebex.UWert
{
    /// <summary>A position that can serve as the payment base, with its valuation flags.</summary>
    public class Bemessungsgrundlage
    {
        public readonly KnownPosition<double> member;
        public readonly bool OhneFCF, OhneNBV, EquityBewertung, CorrectCEInvest, OhneSteuer, OhneTS;
        public Bemessungsgrundlage(KnownPosition<double> member, bool ohneFCF, bool ohneNBV, bool equityBewertung, bool correctCEInvest, bool ohneSteuer, bool ohneTS)
        {
            this.member = member; OhneFCF = ohneFCF; OhneNBV = ohneNBV; EquityBewertung = equityBewertung;
            CorrectCEInvest = correctCEInvest; OhneSteuer = ohneSteuer; OhneTS = ohneTS;
        }
        /// <summary>The known payment bases: entity bases (before debt: WACC) and equity bases (after debt: EKK); "Gewinn" is already after tax.</summary>
        public static readonly Bemessungsgrundlage[] Positionen =
        {
            new Bemessungsgrundlage("FreeCashflow", false, false, false, true, false, false),
            new Bemessungsgrundlage("EBIT", true, false, false, false, false, false),
            new Bemessungsgrundlage("EBITDA", true, false, false, false, false, false),
            new Bemessungsgrundlage("Gewinn", true, true, true, false, true, true),
            new Bemessungsgrundlage("FlowToEquity", false, true, true, true, true, false),
            new Bemessungsgrundlage("umsatzerloese", true, false, false, false, false, false),
        };
        public static IEnumerable<Bemessungsgrundlage> NonEmptyPositionen => Positionen.Where(p => !string.IsNullOrEmpty(p.member?.Name));
        /// <summary>The base of that position name; an unknown name is an entity base without corrections.</summary>
        public static Bemessungsgrundlage FindMember(string name) =>
            Positionen.FirstOrDefault(p => string.Equals(p.member.Name, name, StringComparison.OrdinalIgnoreCase))
            ?? new Bemessungsgrundlage(name ?? "FreeCashflow", false, false, false, false, false, false);
        public override string ToString() => member?.Name;
    }

    /// <summary>The payments of one alternative on the chosen payment base (mean of the simulated position per year).</summary>
    public class Ergebnisbezug : IMill
    {
        public string Name { get; set; } = "zahlung";
        public void GetWorkflow(Workflow w, Supplys supply)
        {
            w.AddInput(UWDescription.ergebnisbezug);
            w.AddOutput(UWDescription.zahlung);
        }
        /// <summary>Result holding the effective tax rate per plan year.</summary>
        public const string PositionSteuersatz = "Steuersatz";
        readonly Bemessungsgrundlage m_b;
        readonly SimResultAlternative m_sra;
        readonly double m_steuer;
        protected Ergebnisbezug(Bemessungsgrundlage b, SimResultAlternative sra, double steuer) { m_b = b; m_sra = sra; m_steuer = steuer; }
        public static Ergebnisbezug Create(UnternehmenswertParameter u, SimResultAlternative sra = null) =>
            new Ergebnisbezug(Bemessungsgrundlage.FindMember(u?.ergebnisbezug), sra, u == null ? 0 : u.Steuersatz * u.steuersatz0);
        /// <summary>The base is already after tax.</summary>
        public bool OhneSteuer => m_b.OhneSteuer;
        /// <summary>Mean simulated payment of the year (NaN without simulation).</summary>
        public double Zahlung(int year) => m_sra != null && m_sra.Simulated ? m_sra.SafeResult(m_b.member.Name, year).mw : double.NaN;
        public Bemessungsgrundlage Bemessung => m_b;
        public bool OhneNBV => m_b.OhneNBV;
        public bool OhneTS => m_b.OhneTS;
        public bool CorrectCEInvest => m_b.CorrectCEInvest;
        /// <summary>Mean payment after tax of the year (NaN without simulation).</summary>
        public double ZahlungNachSteuer(int year) => OhneSteuer ? Zahlung(year) : Zahlung(year) * (1 - m_steuer);
    }
}
