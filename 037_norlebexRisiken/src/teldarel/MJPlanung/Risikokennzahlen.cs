using System;
using Evdavik.Formatting;
using Evdavik.Sim;

namespace teldarel.MJPlanung
{
    /// <summary>
    /// Risk and performance figures of a simulated year/alternative (cockpit): each figure is a
    /// function of the quantile level n (e.g. 0.99).
    /// RAC = loss at the (1-n) quantile of the pre-tax result (0 when that quantile is a profit).
    /// </summary>
    public class Risikokennzahlen
    {
        public const string Ergebnis = "ErgebnisVorSteuer";
        readonly Findings m_findings;
        public int year { get; set; }
        public int alternative { get; set; }

        public Risikokennzahlen(Findings findings) { m_findings = findings; }
        /// <summary>The figures of the document's last simulation.</summary>
        public Risikokennzahlen(Evdavik.Documents.IReadonlyDoc doc) : this(doc.Member.ContainsKey(Evdavik.Aggr.SimResult.Findings.ID) ? Evdavik.Services._AggrServicesExtension.Findings(doc) : null) { }

        /// <summary>The result of a position in the chosen year and alternative (null when not simulated).</summary>
        public Result Result(string name) => m_findings?.Result[name, year, alternative];

        double Mean(string name) => Result(name)?.mw ?? double.NaN;

        /// <summary>Quantile of a result at the given level (NaN when not requested).</summary>
        public double Quantil(string name, double niveau)
        {
            var r = Result(name);
            if (r == null) return double.NaN;
            return r.Quantilwert(r.ReverseNiveau ? 1 - niveau : niveau);
        }

        /// <summary>Risk adjusted capital: the loss of the pre-tax result at level n.</summary>
        public double RAC(double n) { var q = Quantil(Ergebnis, 1 - n); return double.IsNaN(q) ? q : Math.Max(0, -q); }
        /// <summary>Equity over RAC.</summary>
        public double Eigenkapitaldeckung(double n) => Mean("eigenkapital") / RAC(n);
        /// <summary>Liquidity need: the shortfall of liquid funds at level n.</summary>
        public double LiquiditaetsBedarf(double n) { var q = Quantil("liquideMittel", 1 - n); return double.IsNaN(q) ? q : Math.Max(0, -q); }
        /// <summary>Return on risk adjusted capital: expected pre-tax result over RAC.</summary>
        public double RORAC(double n) => Mean(Ergebnis) / RAC(n);
        /// <summary>RAC per sales.</summary>
        public double RACUmsatz(double n) => RAC(n) / Mean("umsatz");
        /// <summary>Return on risk adjusted capital employed: expected pre-tax result over RAC plus bank debt.</summary>
        public double RORACE(double n) => Mean(Ergebnis) / (RAC(n) + Math.Max(0, Mean("verbindlichkeitenBanken")));

        /// <summary>The figure at level niveau, formatted ("" when it cannot be computed).</summary>
        public static string Format(INumberFormat<double> format, double niveau, Func<double, double> action)
        {
            double v;
            try { v = action(niveau); }
            catch (Exception) { return ""; }
            if (double.IsNaN(v) || double.IsInfinity(v)) return "";
            return format != null ? format.Format(v) : v.ToString("#,##0.##");
        }
    }
}
