// Valuation model types the 084 files use: parameters, growth parameters,
// the per-alternative view of the simulation findings, the phase lengths, the payment base.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Sim;
using teldarel.data;

namespace Evdavik.Aggr
{
    /// <summary>Phase lengths of the valuation: plan years (phase 0), growth phase (1), stationary phase (2, one year).</summary>
    public class Lengths
    {
        public readonly int phase0, phase1, phase2;
        public Lengths(norlebex.UWert.UWDocument doc, int maxperiods = -1)
        {
            phase0 = doc.Planungen.Length;
            phase1 = doc.Wachstum?.LaengePhase1 ?? 0;
            phase2 = 1;
            if (maxperiods > 0 && phase0 + phase1 + phase2 > maxperiods) phase1 = Math.Max(0, maxperiods - phase0 - phase2);
        }
        public Lengths(int phase0, int phase1, int phase2 = 1) { this.phase0 = phase0; this.phase1 = phase1; this.phase2 = phase2; }
        public int BeginPhase2 => phase0 + phase1;
        public int Total => BeginPhase2 + phase2;
        static string Spanne(int from, int count) => count <= 0 ? string.Empty : count == 1 ? (from + 1).ToString() : string.Format("{0}-{1}", from + 1, from + count);
        /// <summary>The years of each phase as text, e.g. "1-3".</summary>
        public string SpannePhase0() => Spanne(0, phase0);
        public string SpannePhase1() => Spanne(phase0, phase1);
        public string SpannePhase2() => Spanne(BeginPhase2, phase2);
    }
}

namespace norlebex.UWert
{
    /// <summary>Terminal value (exit) parameters: the valuation method of the exit year (as the risk profile's) plus the multiples.</summary>
    [Serializable]
    public class EndwertParameter : RisikoprofilMethode
    {
        public int Year { get; set; }
        public double FaktorMin { get; set; }
        public double FaktorPlan { get; set; }
        public double FaktorMax { get; set; }
        /// <summary>Exponent of the time weighting of the exit discount.</summary>
        public double Zeitparameter { get; set; } = 1;
        /// <summary>Adjustment of the expected values (shown by the stochastic-multiple report).</summary>
        public double Anpassung { get; set; }
    }

    /// <summary>Cost-of-debt parameters of the cost method: the recovery rate of the lenders.</summary>
    [Serializable]
    public class FKKostenParameter
    {
        public double RecoveryRate;
        /// <summary>Rate at which lenders break even: (1 + rlz) = (1 - pd (1 - RecoveryRate)) (1 + k).</summary>
        public double Fremdkapitalkosten(double rlz, double pd) => (1 + rlz) / (1 - pd * (1 - RecoveryRate)) - 1;
    }

    /// <summary>The valuation parameters of the document (doc member VC.UWPARAMETER), edited by the UWert option pages.</summary>
    [Serializable]
    public class UnternehmenswertParameter : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;
        public void OnPropertyChanged(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));

        // which surfaces the program offers
        public static bool UseSAQ = true, UseRisikoprofil = true, UsePslSteuer = true, UseMultiplikator = true, UseEndwert = true;

        public string id;
        public DateTime stichtag = DateTime.Today;
        public double rlz = 0.03;                     // risk-free rate
        public double RenditeMarktportfolio = 0.08;
        public double DevMR = 0.2;
        public double Niveau = 0.95;
        public RisikomassTyp Risikomass = RisikomassTyp.var;
        public double Diversifikationsfaktor;
        public string ergebnisbezug = "FreeCashflow";
        public string risikobezug = "Gewinn";
        public int Dauer = 1;
        public bool blockweise;
        public double KorrR0;
        public bool KorrMehrjaehrig;
        public PDAnpassen PDAnpassen = PDAnpassen.none;
        public int FirstRiskPeriod;
        public int representativePeriod = -1;
        public bool DetailRechnung = true;
        public double Steuersatz = 0.3, Steuersatz1 = 0.3, Steuersatz2 = 0.3, steuersatz0 = 1, steuersatz0b = 1;
        public double fremdkapitalzins = 0.05;
        public FKZinsTyp fremdkapitalzinstyp = FKZinsTyp.manuell;
        public FKKostenParameter fkkosten = new FKKostenParameter();
        public RRXType xtype;
        public RRYType ytype;
        public bool FKKAnpassen;
        public double eigenkapitalkosten = 0.08;
        public EKZinsTyp eigenkapitalzinstyp = EKZinsTyp.manuell;
        public EKKRData autonom = new EKKRData();
        public EKKRData wertorientiert = new EKKRData();
        public EKMRData beta = new EKMRData();
        public WACCTyp WACCTyp = WACCTyp.marktorientiert;
        public double ZinskorrekturWACC;
        public double zieleigenkapitalquote = 0.3;
        public double Boersenwert;
        public bool usepensionskosten;
        public double pensionskostensatz;
        public double kaufpreis;
        public double inflationsrate;
        public double Nachfragewachstumsrate;
        public double ZDGMax;
        public double Sicherheitsabschlag, SAF1, SAF2, SAF3;
        public double? nbvoverride, pensionsrueckstellungenoverride;
        public string Anpassung, Zeitparameter;
        public Verkaufstyp Verkauf = Verkaufstyp.None;
        public int Verkaufsjahr;
        public RisikoprofilMethode Risikoprofil = new RisikoprofilMethode();
        public EndwertParameter Endwert = new EndwertParameter();
        public PersoenlicheSteuer PersoenlicheSteuer = new PersoenlicheSteuer();
        public MultiplikatorAnsatz Multiplikator = new MultiplikatorAnsatz();

        /// <summary>Year whose results stand for the stationary phase; negative means the terminal period itself.</summary>
        public int RealRepresentativePeriod(int tvperiod) => representativePeriod < 0 ? tvperiod : Math.Min(representativePeriod, tvperiod);
        public bool HasVerkaufFiktiv() => Verkauf == Verkaufstyp.Fiktiv;
        public bool IsVerkauft(int year) => Verkauf == Verkaufstyp.Real && year > Verkaufsjahr;
        public bool IsVerkaufsjahr(int year) => Verkauf == Verkaufstyp.Real && year == Verkaufsjahr;
        public bool HasPslSteuer() => UsePslSteuer && PersoenlicheSteuer != null && PersoenlicheSteuer.Enabled;

        /// <summary>Cost-of-equity method chosen by eigenkapitalzinstyp.</summary>
        public IEKK EKK()
        {
            switch (eigenkapitalzinstyp)
            {
                case EKZinsTyp.autonom: return new EKKRWertAuto(this, autonom);
                case EKZinsTyp.wertorientiert: return new EKKRWertAuto(this, wertorientiert);
                case EKZinsTyp.beta: return new EKMRBeta(this);
                case EKZinsTyp.rating: return new ConstEKK(new EKMRBeta(this).EKKRating());
                default: return new ConstEKK(eigenkapitalkosten);
            }
        }
        /// <summary>Axis captions of the risk-return profile (the choices of 085 BoxRisikoRendite).</summary>
        public string XAxisName => new[] { "WACC", "PD", "Sigma-EBIT" }[(int)xtype];
        public string YAxisName => new[] { "ROCE (95%)", "implizite Rendite" }[(int)ytype];
        /// <summary>Risk of the company (x of the risk-return profile): WACC of the period, default probability (1 - Niveau) or coefficient of variation of the simulated EBIT; NaN when unknown.</summary>
        public float XValue(UWDocument doc, int period, int alternative)
        {
            if (xtype == RRXType.WACC) return (float)new Unternehmenswertmodell(doc, alternative, new Lengths(doc)).WACC(period);
            if (xtype == RRXType.PD) return (float)(1 - Niveau);
            var r = doc.SimResultAlternative(alternative)?.Result(Positionen.EBIT, period);
            return r == null || r.mw == 0 ? float.NaN : (float)(r.mabw / Math.Abs(r.mw));
        }
        /// <summary>Return of the company (y): ROCE at the confidence level or the mean return on equity after tax of the first year; NaN when not simulated.</summary>
        public float YValue(UWDocument doc, int alternative)
        {
            var sra = doc.SimResultAlternative(alternative);
            if (ytype == RRYType.ROCE) { var q = sra?.Result(Positionen.GKR_ROCE, 0); return q == null ? float.NaN : (float)q.Quantilwert(q.ReverseNiveau ? 1 - Niveau : Niveau); }
            var r = sra?.Result(Positionen.EigenkapitalrenditeNachSteuern, 0);
            return r == null ? float.NaN : (float)r.mw;
        }
        /// <summary>Cost of equity for the given year's parameters.</summary>
        public double EKKZ(IDocument doc, IEKKParameter p) => EKK().Eigenkapitalkosten(p);
        /// <summary>Cost-of-debt method chosen by fremdkapitalzinstyp (manual rate, the implicit interest rate or the cost rate).</summary>
        public IFKK FKK() => fremdkapitalzinstyp == FKZinsTyp.Zinsen ? new ZinsFKK(FKKAnpassen) : (IFKK)new ConstFKK(fremdkapitalzinstyp == FKZinsTyp.Kosten ? fkkosten.Fremdkapitalkosten(rlz, 1 - Niveau) : fremdkapitalzins);

        class ConstEKK : IEKK
        {
            readonly double k; public ConstEKK(double k) { this.k = k; }
            public double Eigenkapitalkosten(IEKKParameter param) => k;
            public EKKParameterRequested ParameterRequested() => EKKParameterRequested.none;
        }
        class ConstFKK : IFKK
        {
            readonly double k; public ConstFKK(double k) { this.k = k; }
            public double Fremdkapitalkosten(IFKKParameter param) => k;
            public EKKParameterRequested ParameterRequested() => EKKParameterRequested.none;
        }
        /// <summary>"Zinsen": the year's implicit interest rate (ImpliziterZinssatz, FKKResult); with FKKAnpassen ("Zeitverlauf anpassen") each year's (DiskontFKKCurrent), else the first year's (DiskontFKK).</summary>
        class ZinsFKK : IFKK
        {
            readonly bool m_anpassen; public ZinsFKK(bool anpassen) { m_anpassen = anpassen; }
            public double Fremdkapitalkosten(IFKKParameter param) => m_anpassen || !(param is WACCParamPerSimYear w) ? param.fremdkapitalzins : ((IFKKParameter)w.FirstYear).fremdkapitalzins;
            public EKKParameterRequested ParameterRequested() => m_anpassen ? EKKParameterRequested.CurrentYear : EKKParameterRequested.FirstYear;
        }
    }


    /// <summary>The simulation an alternative (measures mix) of the document stands for.</summary>
    public static class MassnahmeSimulation
    {
        public static SimResultAlternative Create(UWDocument doc, int alternative) => doc.SimResultAlternative(alternative);
    }

    /// <summary>The simulation findings of one alternative (mix), with the phase lengths of the valuation.</summary>
    public class SimResultAlternative
    {
        readonly Findings m_findings;
        readonly Dictionary<string, CacheSimResult> m_cache = new Dictionary<string, CacheSimResult>();
        public SimResultAlternative(Findings findings, int alternative, Lengths lengths)
        {
            m_findings = findings; Alternative = alternative; Lengths = lengths;
        }
        public int Alternative { get; }
        public Lengths Lengths { get; }
        public Findings Findings => m_findings;
        public bool Simulated => m_findings != null && m_findings.MaxPeriods > 0;
        public int MaxPeriods => m_findings?.MaxPeriods ?? 0;
        public Result Result(string name, int year) => m_findings?.Result[name, year, Alternative];
        /// <summary>A result computed once at the end of the simulation (last period).</summary>
        public Result Result(string name) => Result(name, MaxPeriods - 1);
        /// <summary>The result, or an empty one (mean 0) when it was not simulated.</summary>
        public Result SafeResult(string name, int year) => Result(name, year) ?? new Result(new ResultName(name, year, Alternative));
        public Evdavik.Sim.Likeliness Likeliness(string name, int year) => m_findings?.Likeliness[name, year, Alternative];
        public double SafeLikeliness(string name, int year) => Likeliness(name, year)?.Probability ?? 0.0;
        /// <summary>The results of a position for all simulated years (kept per name).</summary>
        public CacheSimResult Cache(string name)
        {
            if (!m_cache.TryGetValue(name, out var r))
                m_cache[name] = r = new CacheSimResult(Enumerable.Range(0, MaxPeriods).Select(y => Result(name, y)).ToArray());
            return r;
        }
        public class CacheSimResult
        {
            readonly Result[] m_r;
            public CacheSimResult(Result[] r) { m_r = r; }
            /// <summary>null for a year that was not simulated (Risikomengen extrapolates the years after the simulation).</summary>
            public Result this[int year] => year >= 0 && year < m_r.Length ? m_r[year] : null;
            public int Length => m_r.Length;
        }
        public void Clear() => m_cache.Clear();
    }
}
