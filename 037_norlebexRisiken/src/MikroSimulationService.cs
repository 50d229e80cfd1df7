// using NORLEBEX.AnwenderMenu.MikroSimulation;
// using teldarel.data.Risiken;
// using teldarel.data.Risiken.AbstractDefinition;
using Evdavik.Aggr;
using Evdavik.Destiny;
using Evdavik.Distribution;
using Evdavik.DropZone;
using SimOptions = Evdavik.Aggr.SimOptions;
// using Evdavik.Erfolgsrisiko;
using Evdavik.Sim;
using System;
using System.Collections.Generic;

namespace norlebex.Risiken
{
    /// <summary>
    /// Static helpers around the Evdavik simulation types: expected value and HSW level per risk,
    /// the largest sample recommendation in an inventory, plausibility checks between questionnaire
    /// answers and risk relevance, and Monte Carlo runs that turn drawn values into a Result with
    /// levels and a histogram.
    /// </summary>
    public static class MikroSimulationService
    {
        #region Niveuakalkulation Risiko

        /// <summary>
        /// Uses the HSW level from SimOptions.RisikoOptions() as the default and passes it to the
        /// overload below.
        /// </summary>
        public static EWHSW EW_HSW(teldarel.data.Risiko risk)
        {
            return EW_HSW(risk, SimOptions.RisikoOptions().hswniveau);
        }

        public static EWHSW EW_HSW(teldarel.data.Risiko risk, double niveau)
        {
            // Each call builds its own MikroSimulation with the level set in the initializer, so
            // calls with different levels do not share settings.
            MikroSimulation ms = new MikroSimulation(Evdavik.Central.Instance) { HSWNiveau = niveau };

            return ms.EW_HSW_Simulated(risk);
        }

        /// <summary>
        /// Gibt die Maximale Empfehlung der Simulation zurück
        /// </summary>
        public static long RecommendedSample(teldarel.data.Risikoinventar ri, out double possibility, out int loops)
        {
            // Only the risks returned by RiskMitSchaden() go into the warehouse, converted with
            // RiskConverterOhneWirkung.
            RiskWarehouse rw = new RiskWarehouse(ri.RiskMitSchaden(), new RiskConverterOhneWirkung(Evdavik.Central.Instance));

            // Both out parameters are assigned before the first return, so an empty warehouse
            // yields 0 samples, possibility 0 and loops 0.
            possibility = 0;
            loops= 0;

            if (rw.IsEmpty)
            {
                return 0L;
            }

            long samples = 0L;
            // Keeps the largest recommendation and the possibility and loop count that came with
            // it. The comparison is strict, so on a tie the earlier risk wins: recommendations
            // 500, 2000, 2000 return 2000 with the values of the second risk. If no recommendation
            // is above 0, all three results stay 0.
            foreach (SimRisiko risk in rw.Risiken)
            {
                long rec = risk.RecommendedSample(out double pos, out int loop);
                if (rec > samples)
                {
                    samples = rec;
                    possibility = pos;
                    loops = loop;
                }
            }

            return samples;
        }

        #endregion

        #region Szenario

        /// <summary>
        /// Plausibel
        /// </summary>
        public static System.Collections.Generic.List<teldarel.data.erfolgspotentiale.definition.information> plausibel(this teldarel.data.erfolgspotentiale.Erfolgspotential ep, teldarel.data.Risikoinventar r, teldarel.data.erfolgspotentiale.definition.Quickcheck qc)
        {
            teldarel.data.erfolgspotentiale.definition.Quickcheck def = qc;
            // The check runs before any answer is read, so a missing quickcheck throws an
            // ArgumentNullException instead of failing on def.plausibel.
            if (def == null) throw new System.ArgumentNullException("def");

            var list = new System.Collections.Generic.List<teldarel.data.erfolgspotentiale.definition.information>();

            #region Zusammenhang Prozessoptimierung und Prozessarbeitsteilung
            // Each rule adds a fixed entry of def.plausibel by position 0 to 8, so that list must
            // hold at least nine entries. The operator & does not short-circuit, so both answers
            // are always read.
            if ((ep.get_antwort("2.2") == 4) & (ep.get_antwort("4.7") == 4))
                list.Add(def.plausibel[0]);
            #endregion

            #region Zusammenhang Prozessoptimierung, Prozessarbeitsteilung, Standardisierung
            // When both outer answers are above 2, the two inner conditions are tested
            // independently, so this block can add zero, one or two entries.
            if ((ep.get_antwort("2.1") > 2) & (ep.get_antwort("4.6") > 2))
            {
                if ((ep.get_antwort("3.2") > 2)) list.Add(def.plausibel[1]);
                if ((ep.get_antwort("4.3") > 2)) list.Add(def.plausibel[2]);
            }
            #endregion

            #region Zusammenhang Prozessarbeitsteilung und Unternehmensgröße
            if ((ep.get_antwort("4.1") < 2) & (ep.get_antwort("4.6") > 2))
                list.Add(def.plausibel[3]);
            #endregion

            #region Zusammenhang Tertiäre Leistung und Rechtliche Rahmenbedingungen
            if ((ep.get_antwort("3.4") == 0) & (ep.get_antwort("3.5") == 4))
                list.Add(def.plausibel[4]);
            #endregion

            #region Zusammenhang Prozessarbeitsteilung und Prozessformalisierung
            if ((ep.get_antwort("3.2") > 2) & (ep.get_antwort("4.8") < 2))
                list.Add(def.plausibel[5]);
            #endregion
            #region Zusammenhang Durchlaufzeit
            // A negative answer skips the rule. Relevance is compared with the answer plus one:
            // answer 2 gives 3, so relevance 5 (difference 2) adds an entry and relevance 4
            // (difference 1) does not. With & the answer is read even when the risk is missing.
            if (r.RiskByCatNr("M02d") != null & ep.get_antwort("2.2") >= 0)
            {
                teldarel.data.Risiko risk = r.RiskByCatNr("M02d");
                if (Math.Abs(risk.Relevanz.Value - (ep.get_antwort("2.2") + 1)) > 1) list.Add(def.plausibel[6]);
            }
            #endregion
            #region Zusammenhang Prozessausfall
            // Same rule as above, for risk G01a and answer 2.3.
            if (r.RiskByCatNr("G01a") != null & ep.get_antwort("2.3") >= 0)
            {
                teldarel.data.Risiko risk = r.RiskByCatNr("G01a");
                if (Math.Abs(risk.Relevanz.Value - (ep.get_antwort("2.3") + 1)) > 1) list.Add(def.plausibel[7]);
            }
            #endregion
            #region Zusammenhang Verteilung
            // Same rule as above, for risk M02c and answer 4.7.
            if (r.RiskByCatNr("M02c") != null & ep.get_antwort("4.7") >= 0)
            {
                teldarel.data.Risiko risk = r.RiskByCatNr("M02c");
                if (Math.Abs(risk.Relevanz.Value - (ep.get_antwort("4.7") + 1)) > 1) list.Add(def.plausibel[8]);
            }
            #endregion
            return list;
        }

        #endregion

        #region MultiRiskSimulation

        /// <summary>
        /// Soll mehrere Risiken so simulieren, dass deren Kovarianzen berücksichtigt werden.
        /// </summary>
        public static Evdavik.Sim.Result MultiRiskSimulation(Evdavik.Sim.ResultName name
            , SimRisiko[] risiken
            , int loops
            , double[] quantile
            )
        {
            Result result = null;

            // A null risk array returns null rather than an empty Result.
            if (risiken == null) return result;

            // die Liste der Risiken
            int cRisiko = risiken.Length;

            // BufVector für das total summieren. Ist allerdings etwas ungenau, da es mit den simuierten (Entscheidung-Dispensation) Werten gefüllt wird
            var total = new Evdavik.DropZone.BufVector(loops);

            // All risks register their damage into this one composer, so a single DestinyLife
            // draws for them together.
            DestinyComposer comp = new DestinyComposer();

            RandomParameter rak = new RandomParameter();

            // Versuch eine Menge (cRisiko) an Risiken zu registrieren
            for (int i3 = 0; i3 < cRisiko; i3++)
            {
                risiken[i3].RegisterSchaden(comp, 1);
            }

            // Destiny initiieren
            var destiny = new DestinyLife(comp);
            // The poll provider wraps the destiny's dispenser and is handed to CreateDispensation
            // together with the random parameter.
            var pp = new Evdavik.Destiny.Destiny.DestinyPollProvider(destiny.GetDispenser());
            // Destiny komponieren
            destiny.CreateDispensation(rak, pp, rak.Thread, 1);

            // Generierungsfälle initialisieren
            destiny.Start(loops, 1);

            // die Periode auf Risiko Null
            rak.SetPeriod(0);

            // für alle Loops
            for (int i6 = 0; i6 < loops; i6++)
            {
                // The loop index is set before StartPeriod, so each pass draws a fresh set of
                // values for that loop.
                rak.Loop = i6;

                destiny.StartPeriod(rak);

                // aufsummieren des Total
                double summe = 0.0;
                // Reads dispenser indices 0 to cRisiko-1 from the current poll, one per registered
                // risk, and adds them into one total per loop.
                for (int i7 = 0; i7 < cRisiko; i7++)
                {
                    summe += rak.CurrentPoll[new Evdavik.Int<Evdavik.Destiny.Dispenser>(i7)];
                }

                // One summed value per loop; total has exactly loops entries.
                total.data[i6] = summe;
            }
            //schneidet eine NiveauCache aus dem Quantilen-Vektor
            var cache = new Evdavik.DropZone.NiveauCache(quantile);
            // erzeugt ein Ergebniss. Nach interner Sortierung mit den Niveaus und der Schwankung 
            result = new Evdavik.Sim.Result(name);

            // The totals are turned into the Result together with the quantile levels from the
            // cache.
            result.InitializeAll(total, cache, true);

            // Die Verteilungsklasse lässt sich im Anschluss wie ein allgemeines histogram verwenden
            result.Histogram = new histogram(total, true);
            // A histogram whose cluster is null is not kept, so callers get a null Histogram
            // instead of an empty one.
            if (result.Histogram.cluster == null) { result.Histogram = null; }

            return result;
        }
        #endregion

        #region Mikro... einfache Monte Carlo Simulation

        /// <summary>
        /// Calls the delegate loops times and treats each return value as one simulated outcome. A
        /// null delegate returns null.
        /// </summary>
        public static Evdavik.Sim.Result Mikrosimulation(Evdavik.Sim.ResultName name
            , Func<double> random
            , int loops
            , double[] quantile)
        {
            if (random == null) return null;

            var results = new Evdavik.DropZone.BufVector(loops);

            //Simulation mit Iteration über random
            for (var i = 0; i < loops; i++) results.data[i] = random();

            //Festlegen einer NiveauCache aus dem Quantilen-Vektor
            var cache = new Evdavik.DropZone.NiveauCache(quantile);
            // erzeuge ein Ergebnis. Nach interne Sortierung mit den Niveaus und der Schwankung 
            var result = new Evdavik.Sim.Result(name);

            // initialien
            result.InitializeAll(results, cache, true);

            // Die Verteilungsklasse lässt sich im Anschluss wie ein allgemeines histogram verwenden
            result.Histogram = new histogram(results, true);
            if (result.Histogram.cluster == null) { result.Histogram = null; }

            return result;
        }

        /// <summary>
        /// Same as the delegate version, but draws from an IDistribution and sets ReverseNiveau on
        /// the Result before it is initialized.
        /// </summary>
        public static Evdavik.Sim.Result Mikrosimulation(Evdavik.Sim.ResultName name
            , IDistribution random
            , int loops
            , double[] quantile, bool ReverseNiveau)
        {
            if (random == null) return null;

            var results = new Evdavik.DropZone.BufVector(loops);

            //Simulation mit Iteration über random
            for (var i = 0; i < loops; i++) results.data[i] = random.Draw();

            //Festlegen einer NiveauCache aus dem Quantilen-Vektor
            var cache = new Evdavik.DropZone.NiveauCache(quantile);

            //Ergebnis
            var result = new Evdavik.Sim.Result(name);

            // Reverse NiveauCache berechnen?
            result.ReverseNiveau = ReverseNiveau;

            // initialien
            result.InitializeAll(results, cache, true);

            // Die Verteilungsklasse lässt sich im Anschluss wie ein allgemeines histogram verwenden
            result.Histogram = new histogram(results, true);
            if (result.Histogram.cluster == null) { result.Histogram = null; }

            return result;
        }

        /// <summary>
        /// Pushes each draw into a MeanItem, so no per-loop buffer is kept. The Result carries only
        /// the mean and the standard deviation, with no levels and no histogram.
        /// </summary>
        public static Evdavik.Sim.Result MikrosimulationMWStdabw(Evdavik.Sim.ResultName name
            , IDistribution random
            , int loops
            , double[] quantile, bool ReverseNiveau)
        {
            if (random == null) return null;

            var results = new Evdavik.DropZone.MeanItem(name, 0);

            //Simulation mit Iteration über random
            for (var i = 0; i < loops; i++) results.PushRegular(random.Draw());

            var result = new Evdavik.Sim.Result(name);
            // Reverse NiveauCache berechnen?
            result.ReverseNiveau = ReverseNiveau;
            // The mean and standard deviation are taken from the MeanItem after all loops draws.
            result.mw = results.Mean();
            result.mabw = results.StdAbw();

            return result;
        }
        #endregion
    }
}
