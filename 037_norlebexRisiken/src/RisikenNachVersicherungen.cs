/*
 * Links pre-insurance risks to insurance contracts for one alternative, then builds per-thread
 * simulation insurance objects from that link. The constructor selects contracts, sums their
 * premiums and fills a bit matrix with contracts as rows and risks as columns. SimVersicherungen
 * must run after construction because it reads only that matrix. It walks the matrix column by
 * column and creates each contract's simulation object once per call. It returns a
 * RisikoMitVersicherung that maps every simulated risk to an applicator over its contracts.
 */
using teldarel.data;
using teldarel.func;
using Evdavik;
using Evdavik.Aggr;
// using Evdavik.Aggr.Log;
using Evdavik.Matrix;
using Evdavik.Sim;
// using teldarel.data.Managed;
using System;
using System.Collections.Generic;
using System.Linq;

namespace norlebex.Risiken
{
    public class RisikenNachVersicherungen
    {
        public readonly int alternative;
        protected readonly double praemien;
        /// <summary>
        ///     Matrix bezgl. Risiken und Versicherungen. i.e. Das Risiko i hat Anteil bei der Versicherung v
        /// </summary>
        protected readonly BitMatrix RisikoJeVersicherung;
        /// <summary>
        /// Counts the matrix cells set to true; zero means no selected contract covers any risk,
        /// which IsEmpty and SimVersicherungen both test.
        /// </summary>
        protected readonly int TotalMatrixChecks;
        /// <summary>
        ///     Versicherungsmix
        /// </summary>
        protected readonly Versicherungen versicherungen;
        /// <summary>
        ///     Risiken vor Versicherungen
        /// </summary>
        protected readonly RisikenVorVersicherung rvv;

        /// <summary>
        ///     RV = RisikenVor... + Versicherungen => RisikenNach  ..Versicherungen
        /// </summary>
        public RisikenNachVersicherungen(RisikenVorVersicherung rvv, Versicherungen versicherungen, int alternative,
            InstrumentenBuendel.Mix imix)
        {
            this.alternative = alternative;
            this.rvv = rvv;
            this.versicherungen = versicherungen;
            // Rows are indexed like versicherungen.items and columns like rvv, so cell [i, j]
            // means contract i covers risk j.
            RisikoJeVersicherung = new BitMatrix(versicherungen.length, rvv.Count);
            TotalMatrixChecks = 0;

            praemien = 0;
            var mix = MMix.FromIndex(alternative);
            for (var i = 0; i < versicherungen.length; ++i)
            {
                var v = versicherungen.items[i];
                // With an instrument mix given, the contract must be one of its Versicherung
                // instruments; otherwise the alternative's MMix decides. In both cases the
                // coverage sum must be positive.
                if ((imix != null ? imix.Instrumente.OfType<teldarel.data.Versicherung>().Contains(v) : v.IsInMix(mix)) &&
                    v.DeckungssummeSng > 0)
                {
                    // The premium is added for every selected contract, even one that ends up
                    // linked to no risk.
                    praemien += v.praemieSng;
                    var versi = versicherungen.items[i];
                    for (var j = 0; j < rvv.Count; ++j)
                    {
                        // Original(j) may be null, and that column then stays all false. Only
                        // risks with an AO effect that carry this contract get a cell.
                        var rv = rvv.Original(j);
                        if (rv != null && rv.HasAOWirkung && rv.HasVersicherung(versi))
                        {
                            RisikoJeVersicherung[i, j] = true;
                            ++TotalMatrixChecks;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// When no cell is set, the result is an empty RisikoMitVersicherung whose Versicherungen
        /// stays null.
        /// </summary>
        public RisikoMitVersicherung SimVersicherungen(int thread)
        {
            var ret = new RisikoMitVersicherung();
            if (TotalMatrixChecks > 0)
            {
                // Keyed by vid, so a contract covering several risks becomes one shared simulation
                // object within this call.
                var uniqueVersicherung = new Dictionary<int, teldarel.func.Versicherung>();
                for (var i = 0; i < rvv.Count; ++i)
                {
                    var versicherungen = new List<teldarel.func.Versicherung>();
                    // Yields the row, meaning contract, indices set for risk column i.
                    foreach (var trueIndex in RisikoJeVersicherung.TruesPerColumn(i))
                    {
                        var vers = this.versicherungen.items[trueIndex];
                        if (!uniqueVersicherung.TryGetValue(vers.vid, out var simVersicherung))
                        {
                            // A positive maximum compensation selects the multi-risk variant
                            // carrying that cap; zero or negative gives a single-risk contract.
                            if (vers.HoechstentschaedigungSng > 0)
                            {
                                simVersicherung = new MultiRiskVersicherung(vers.vid, vers.DeckungssummeSng,
                                    vers.SelbstbehaltSng, vers.HoechstentschaedigungSng);
                            }
                            else
                            {
                                simVersicherung = new SingleRiskVersicherung(vers.DeckungssummeSng, vers.SelbstbehaltSng);
                            }
                            simVersicherung.Competence.Alternative = alternative;
                            simVersicherung.Competence.Thread = thread;
                            uniqueVersicherung[vers.vid] = simVersicherung;
                        }
                        versicherungen.Add(simVersicherung);
                    }
                    // Every risk column gets an entry, even when its contract list is empty.
                    ret.Add(rvv[i].risiken, versicherungen);
                }
                ret.Versicherungen = new SimVersicherungen(uniqueVersicherung.Values.ToArray(), new Evdavik.Sim.Competence(-1, alternative, thread));
            }
            return ret;
        }
        public bool IsEmpty => TotalMatrixChecks == 0;
        public double Praemie => praemien;

        public class RisikoMitVersicherung
        {
            private readonly System.Collections.Generic.Dictionary<SimRisiko, InsuranceApplicator> risks;
            public SimVersicherungen Versicherungen { get; internal set; }

            public RisikoMitVersicherung() { risks = new Dictionary<SimRisiko, InsuranceApplicator>(); }
            /// <summary>
            /// All risks passed in one call share a single applicator; adding a risk that is
            /// already present makes Dictionary.Add throw.
            /// </summary>
            public void Add(IEnumerable<SimRisiko> risiken, IEnumerable<teldarel.func.Versicherung> versicherungen)
            {
                var apply = InsuranceApplicator.Create(versicherungen.ToArray());
                foreach (var risk in risiken)
                {
                    risks.Add(risk, apply);
                }
            }
            public InsuranceApplicator Applicator(SimRisiko risk)
            {
                // Throws KeyNotFoundException for a risk that was never added.
                return risks[risk];
            }
        }
    }
}
