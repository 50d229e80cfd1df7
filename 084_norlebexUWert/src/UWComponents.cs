// Simulation components of the UWert frame that need nothing beyond the
// valuation parameters: growth of the years after the plan, the terminal price and the results the
// valuation methods read.
using System;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Destiny;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Sim;

namespace norlebex.UWert
{
    /// <summary>Years after the plan (copied from the prior year) grow with the rates of phase 1, then phase 2.</summary>
    public class WachstumComponent : SimComponent
    {
        UnternehmenswertParameter u;
        WachstumsParameter w;
        public override void CreateComponent(SimSetup setup)
        {
            var d = new UWDocument(setup.Context.Get<IDocument>(Ctx.Document));
            u = d.UWParameter; w = d.Wachstum;
        }
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            if (w == null || u == null) return;
            int y = ini.Period - ini.Parent.OrgPeriods;
            bool p1 = y < w.LaengePhase1;
            var ay = new AdvanceYear(w.Investitionszeitpunkt1)
            {
                UmsatzWachstumsrate = p1 ? w.WachstumsrateUmsatz1 : w.WachstumsrateUmsatz2,
                KostenWachstumsrate = p1 ? w.WachstumsrateUmsatz1 : w.WachstumsrateUmsatz2,
                fkz = u.fremdkapitalzins,
                steuersatz = (p1 ? u.Steuersatz1 : u.Steuersatz2) * u.steuersatz0,
                ausschuettungsquote = p1 ? w.Ausschuettungsquote1 : w.Ausschuettungsquote2,
                abschreibungsquote = p1 ? w.Abschreibungsquote1 : w.Abschreibungsquote2,
                investitionsquoteGesamt = p1 ? w.investitionsquoteGesamt1() : w.investitionsquoteGesamt2(),
                TVPeriod = !p1
            };
            ini.AddEffect(new WachstumEffect(ay));
        }

        sealed class WachstumEffect : Effect
        {
            readonly AdvanceYear m_ay;
            public WachstumEffect(AdvanceYear ay) { m_ay = ay; Name = "Wachstum"; }
            public override void Claim(EffectedPositions ep) => ep.Add(AdvanceYear.Positions, op.write);
            public override IAction CreateStagedAction(ActionCreateParam param) => param.stage == StageID.aborted ? null : new Act(param.CreateCompetence(), m_ay);
            sealed class Act : IAction
            {
                readonly Competence m_c; readonly AdvanceYear m_ay;
                public Act(Competence c, AdvanceYear ay) { m_c = c; m_ay = ay; }
                public ICompetence Competence => m_c;
                public void Initialize(ActionParameter param) { }
                public void Action(ActionParameter param) => m_ay.Apply(param.simperiod, null);
            }
        }
    }

    /// <summary>The exit price: the multiple, drawn per loop from the triangle min, plan (most likely), max, times the position, as result "EndwertPreis" of the exit year (Endwert.Year, where UWEndwert and UWDCF read it).</summary>
    public class EndwertComponent : SimComponent
    {
        int m_year;
        EndwertParameter m_e;
        FaktorEffect m_faktor;
        public override void CreateComponent(SimSetup setup)
        {
            var d = new UWDocument(setup.Context.Get<IDocument>(Ctx.Document));
            m_e = d.UWParameter?.Endwert;
            m_year = Math.Min(setup.MaxPeriods - 1, m_e?.Year ?? d.TVPeriod);
            if (m_e != null) m_faktor = new FaktorEffect(m_e);
        }
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            if (m_e == null || ini.Period != m_year) return;
            ini.AddEffect(m_faktor);
            ini.ResultInitializer.AddResult(new ResultRequest(Positionen.EndwertPreis, ini)
            {
                Field = { MitMittelwert = true, MitQuantilen = true, MitVerteilung = true, ReverseNiveau = true }, // its risk is a low price (Result.VaR), as RisikoprofilResult's
                Source = new PreisSource(m_e.Position, m_faktor)
            });
        }
        /// <summary>Registers the multiple's triangle with the run's random numbers, one draw a loop (as 055 GeldmarktzinsEffect).</summary>
        sealed class FaktorEffect : Effect
        {
            readonly EndwertParameter m_e;
            public Int<Dispenser> Index;
            public FaktorEffect(EndwertParameter e) { m_e = e; Name = "Multiplikator"; }
            public override void Initialize(Initializer ini)
            {
                if (ini.action == IniAction.Register1)
                    Index = ini.destiny.RegisterA(GenericAllocator.Create(TriangularDistribution.Create(m_e.FaktorMin, m_e.FaktorPlan, m_e.FaktorMax)), Destiny.Drawing.PerLoop, "Multiplikator");
            }
            public override IAction CreateStagedAction(ActionCreateParam param) => null;
        }
        sealed class PreisSource : IValueSource<double>
        {
            readonly string m_position; readonly FaktorEffect m_faktor;
            IPropertyAccessor<double> m_acc;
            public PreisSource(string position, FaktorEffect faktor) { m_position = position; m_faktor = faktor; }
            public string Name => Positionen.EndwertPreis;
            public double GetValue(ActionParameter param) => param.CurrentPoll[m_faktor.Index] * param.simperiod[m_acc];
            public void Initialize(ActionParameter param) => m_acc = param.SimTemplate.SafeAccessorOf<double>(m_position);
            public void Claim(EffectedPositions ep) => ep.Add(m_position, op.read);
            public IValueSource<double> Clone() => new PreisSource(m_position, m_faktor);
        }
    }

    /// <summary>Requests the per-year results the valuation methods read: the payment base, the risk base, sales and interest, the capital the WACC weighs (WACCParamPerSimYear, UWDCF), the uncertain payout (UWEndwert) and the financial rating's default probability (UWDCF.BedPD, 086 OutcomeReportWACC).</summary>
    public class UWComponent : SimComponent
    {
        static readonly string[] Kapital = { "eigenkapital", "verzinslicheVerbindlichkeiten", "pensionsrueckstellungen", "fremdkapital", "nettobankverbindlichkeiten", "eigenkapitalquote", "ImpliziterZinssatz", "betriebsnotwendigesVermoegenCE", "EBIT", "Bilanzgewinn", "unsichereAusschuettung", "FinanzratingPD" };
        readonly IResultFrame m_frame;
        string[] m_names;
        public UWComponent(IResultFrame frame) { m_frame = frame; }
        public override void CreateComponent(SimSetup setup)
        {
            var u = new UWDocument(setup.Context.Get<IDocument>(Ctx.Document)).UWParameter;
            m_names = new[] { u?.ergebnisbezug, u?.risikobezug, "Umsatz", "zinsaufwendungen" };
        }
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            foreach (var n in m_names)
                if (!string.IsNullOrEmpty(n) && setup.PrepareTemplate.SimTemplate.HasTemplate(n))
                {
                    // the risk measures need the distribution, so a plainer request of the same name is replaced; the risk is the lower end (Result.VaR), as RisikoprofilResult's
                    ini.ResultInitializer.RemoveResult(n);
                    ini.ResultInitializer.AddResult(new ResultRequest(n, ini) { Field = { MitMittelwert = true, MitQuantilen = true, MitVerteilung = true, ReverseNiveau = true } });
                }
            foreach (var n in Kapital)
                if (setup.PrepareTemplate.SimTemplate.HasTemplate(n))
                    ini.ResultInitializer.AddResult(n, ini);
        }
    }
}
