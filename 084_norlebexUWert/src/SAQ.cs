// Certainty-equivalent (SAQ) discounts and the market risk price the 084 valuation methods use.
using System;
using System.Collections.Generic;
using Evdavik.Documents;
using Evdavik.Sim;
using Investigator;

namespace norlebex.UWert
{
    /// <summary>The risk measure as the certainty-equivalent methods see it.</summary>
    public interface IRisikomass
    {
        double Risikomenge(Result sim, double niveau);
    }

    /// <summary>Market price of one unit of risk: (r_M - r_f) / R(r_M), R being the chosen risk measure of the market return.</summary>
    public class MarktRisiko : IMill, IMath
    {
        readonly UnternehmenswertParameter u;
        public MarktRisiko(UnternehmenswertParameter u, IDocument doc) { this.u = u; }
        public string Name { get; set; } = "RisikopreisSAQ";
        public double Risikopreis(int year) =>
            (u.RenditeMarktportfolio - u.rlz) / Risikomass.CreateRisikomass(u.Risikomass).Normal(1 - u.Niveau, u.RenditeMarktportfolio, u.DevMR);
        public void GetWorkflow(Workflow w, Supplys supply)
        {
            w.AddInput(UWDescription.rlz);
            w.AddOutput(new Requirement(Name, typeof(double), ExpectedSource.System));
        }
        public string Formula(DescriptionType type, NamedMathParameters param, Supplys supply) =>
            "<symbol>lambda</symbol>=<div><span>r<sub>M</sub>-r<sub>f</sub></span><span>R(r<sub>M</sub>)</span></div>";
    }

    /// <summary>Certainty equivalent: expected payment minus the safety discount.</summary>
    public abstract class SAQ
    {
        protected readonly UnternehmenswertParameter u;
        public readonly MarktRisiko marktRisiko;
        protected SAQ(UnternehmenswertParameter u, IDocument doc) { this.u = u; marktRisiko = new MarktRisiko(u, doc); }
        public double SEquivalence(double erwartungswert, double abschlag) => erwartungswert - abschlag;
    }

    /// <summary>SA(Z) = Sicherheitsabschlag + SAF1*E(Z) + SAF2*E(Umsatz) + SAF3*R_div*lambda (the SEQ formula of UWSEQ).</summary>
    public class SAQWACC : SAQ
    {
        readonly XRisikomengen m_ekb;
        public SAQWACC(UnternehmenswertParameter u, XRisikomengen ekb, IDocument doc) : base(u, doc) { m_ekb = ekb; }
        public double SEAbschlag(double zahlung, double umsatz, int year) =>
            u.Sicherheitsabschlag + u.SAF1 * zahlung + u.SAF2 * umsatz + u.SAF3 * m_ekb.EKB.MehrjahresRisikomenge(year) * marktRisiko.Risikopreis(year);
    }
}
