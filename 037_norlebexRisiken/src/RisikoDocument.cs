/*
 * Loads the risk inventory, plan parameters and insurance contracts from a document when
 * constructed. Only risks returned by RiskMitSchaden are kept. Initialize converts those risks and
 * keeps the pre-insurance set in RVV only when it holds at least one risk. Fremdwaehrung
 * independently builds up to two normally distributed foreign-currency risks from the plan
 * parameter balances.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Aggr;
using Evdavik.Services;
using teldarel.data;
// using teldarel.data.Helper;
using Evdavik.Destiny;
using Evdavik.Distribution;
using Schaden = Evdavik.Distribution.Schaden; // the loss distribution, not teldarel.data.Schaden

namespace norlebex.Risiken
{
    public class RisikoDocument
    {
        public RisikenVorVersicherung RVV { get; protected set; }
        public readonly Evdavik.Documents.IDocument Document;
        public readonly teldarel.data.PlanParameter PlanParameter;

        public readonly teldarel.data.Risiko[] Risikoinventar;
        public readonly teldarel.data.Versicherungen Versicherungen;
        
        /// <summary>
        /// Stays null until a caller assigns it.
        /// </summary>
        public List<double> praemien { get; set; }

        public RisikoDocument(Evdavik.Documents.IDocument doc)
        {
            Document = doc;
            teldarel.data.Risikoinventar inv = Document.Risikoinventar();
            Risikoinventar = inv.RiskMitSchaden().ToArray();

            PlanParameter = Document.PlanParameter();
            Versicherungen = Document.Versicherungen();
        }

        public IEnumerable<SimRisiko> Fremdwaehrung()
        {
            teldarel.data.PlanParameter pp = this.PlanParameter;
            RisikoWirkung w = null;
            // The static Fremdwaehrungsposition gets an effect only when it is set and differs,
            // ignoring case, from the inventory's risk position; otherwise w stays null and plain
            // losses are built.
            if (!String.IsNullOrEmpty(teldarel.data.PlanParameter.Fremdwaehrungsposition) && !String.Equals(teldarel.data.PlanParameter.Fremdwaehrungsposition, teldarel.data.Risikoinventar.Risikoposition, StringComparison.OrdinalIgnoreCase))
            {
                // The loss is added to that position with factor 1.0.
                w = new RisikoWirkung(teldarel.data.PlanParameter.Fremdwaehrungsposition, 1.0, ImpactType.add);
            }
            List<SimRisiko> ret = new List<SimRisiko>();
            ret.AddRange(AddFremdwaehrung("Fremdwährung 1", "_FW1_", pp.Saldo1, w));
            ret.AddRange(AddFremdwaehrung("Fremdwährung 2", "_FW2_", pp.Saldo2, w));
            return ret;
        }

        protected SimRisiko[] AddFremdwaehrung(string name, string id, WertMitStdAbw Saldo, RisikoWirkung w)
        {
            double f = Saldo.wert;
            // Wenn Betrag und Standardabweichung ungleich 0, dann machen
            if (Saldo.wert * Saldo.StdAbw != 0)
            {
                // Normal distribution with sigma equal to the balance's standard deviation,
                // allocated around mean 0.
                var n = new NormalDistributionMy0() { Sigma = Saldo.StdAbw };
                var na = new NormalAllocation(n, 0.0, Saldo.StdAbw);

                // addiere Id, Name, Schaden + Wirkung, Fremdwährungsbetrag => einzelne Fremdwährung
                ISchadensverteilung s;
                if (w != null)
                {
                    var s2 = new SchadenMitWirkung(na, w);
                    s = s2;
                }
                else
                {
                    var s2 = new Schaden(na);
                    s = s2;
                }
                // Erzeuge Fremdwährungsschaden
                var ret = new SimRisiko[1]
                {
                    new RisikoFremdwährung(name, id, s, Saldo.ARParam, f)
                };
                return ret;
            }
            else
                return new SimRisiko[] { };
        }

        /// <summary>
        /// When conversion yields no risks, RVV keeps its previous value, null for a new instance,
        /// but the converted list is still returned.
        /// </summary>
        public IEnumerable<ConvertedRisk> Initialize(IRiskConverter converter)
        {
            // Initiale Risiken
            var d = new RisikenVorVersicherung(Risikoinventar, converter);
            // Speichere RVV, wenn Risiken vorhanden
            if (d.Risiken().Any())
                RVV = d;

            // Speichere konvertierte Risiken => Liste von ConvertedRisk
            return d.ConvertedRisiken();
        }
    }
}
