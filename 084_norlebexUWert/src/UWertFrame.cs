/*
 * Sets up a company-value simulation. CreateSetup reads the document, stores the valuation
 * parameters, creates the alternatives and registers all components by name. CreateEffects then
 * wires those components for each alternative and period, and CreateResults adds the plan result
 * requests. Periods inside the original plan get AC and risk-factor effects, while later periods
 * are copied from the prior year and grown, either from the growth-extended sequence that
 * CreateSequence builds or as plain successors made in OrgPeriodsToSimPeriods. The static switches
 * UAE, NPS and NES are shared by all instances and change the number of alternatives and periods.
 * Under UAE several components and the base results are used only for the first half of the
 * alternatives.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using norlebex.Divers;
using norlebex.gesamtrating;
using norlebex.gesamtrating.UniversalImpact;
using norlebex.IZ;
using norlebex.KreditSpiegel;
using norlebex.Risiken;
// using norlebex.uprofil.data;
// using norlebex.Year;
using teldarel.data;
using teldarel.MJPlanung;
// using teldarel.Risikofaktor;
using norlebex.Risikofaktor;
using Evdavik;
using Evdavik.Aggr;
// using Evdavik.Aggr.CustomFormulas;
// using Evdavik.Aggr.Dokument;
// using Evdavik.Aggr.Validation;
using Evdavik.Documents;
using Evdavik.DropZone;
using Evdavik.Fluctuation;
using Evdavik.Formatting;
using Evdavik.Infrastructure.Attributes;
// (Key is a type, not a namespace) using Evdavik.Key;
using Evdavik.Properties;
using Evdavik.Sim;
using static Evdavik.Sim.Effect;
// using Evdavik.Template;
// using Validation;

namespace norlebex.UWert
{
    /// <summary>
    /// Das folgende Modell ist geeignet um Unternehmensbewertungen nach jeder Methode des Typs VC und Shareholder 
    /// durchzuführen, die die Annahme machen, dass theoretisch am Ende einem Zeitpunkt mit einem Ertragswert konvergiert
    /// werden kann.
    /// <para>Option NPS:Simulationsergebnisse werden in 1 Jahr Intervallen erstellt.
    /// Option NES: Simulationszeitraum ist genau 1 Jahr
    /// </para>
    /// </summary>
    [Frame("UWert", "Unt-Wert Simulation")]
    public class UWertFrame : Risiken.AggregationFrame
    {
        /// <summary>
        /// Key under which the valuation document is kept in the simulation context.
        /// </summary>
        public static readonly SimContextMember<UWDocument> UWDocument = "udoc";
        public static readonly IDType<AltID> AltMassnahmen = "Measures";
        public static readonly IDType<AltID> AltUAE = "UAE";
        /// <summary>
        /// When set, every instrument mix is simulated twice, and the second half of the
        /// alternatives skips Endwert, FRResults, LResult, Abort and the base results.
        /// </summary>
        [ExternalSwitch("Überschuldungsausgleich")]
        public static bool UAE = false;
        /// <summary>
        /// Nur Planjahre simulieren
        /// </summary>
        [ExternalSwitch("Nur Planjahre simulieren")]
        public static bool NPS = false;
        /// <summary>
        /// Nur Einjährige Simulation
        /// </summary>
        [ExternalSwitch("Nur einjährig simulieren")]
        public static bool NES = false;

        /// <summary>
        /// Set in CreateSetup and read by ReverseQuantilNiveau; it is null until CreateSetup has
        /// run.
        /// </summary>
        protected UnternehmenswertParameter uwp;

        /// <summary>
        /// When true, CreateSetup registers a NoNormalizer in place of the credit or standard
        /// normalizer.
        /// </summary>
        public bool nonormalization = false;

        /// <summary>
        /// Attached to the simulator in CreateSimulator; it registers the "aborted" stage before
        /// initialization.
        /// </summary>
        void BeforeInit(SimBase sender, Initializer ini)
        {
            ini.StageManager.Register("aborted");
        }
        /// <summary>Für den Fall, dass X(t)=f(X(t-1)) für alle t&gt;t0, muss man ja einen eigenständigen Pfad simulieren. In diesem Vorgang kann man hierbei ein Wachstumsfaktor modulieren. Am Ende advanciert.</summary>
        protected static IEnumerable<teldarel.data.Jahresabschluss> CreateSequence(Evdavik.Aggr.WachstumsParameter w, UnternehmenswertParameter u, JASequenceAlternativeManager sample, IPropertyProviderCreator template, int years, int adv)
        {
            // Without growth parameters or advance years the sample sequence is passed on with the
            // requested length and no growth modification.
            if (w == null || adv == 0)
                return new JASequenceAlternativeManager("SimAdvance", sample.Sequence, years, template).Sequence;
            ModificationContext Ma = new ModificationContext();
            // Growth starts from the last plan statement; each loop iteration derives its
            // successor and applies one year's rates to it, so adv successive years are built.
            var itd = sample.Sequence.Last();
            Evdavik.Aggr.WachstumsGenerator wg = new Evdavik.Aggr.WachstumsGenerator(w, itd);
            AdvanceYear ay = new AdvanceYear(w.Investitionszeitpunkt1);
            for (int y = 0; y < adv; y++)
            {
                itd = new JASuccessorManager("Advance", itd).Successor;
                // The first LaengePhase1 iterations are phase 1: with LaengePhase1 3, y 0 to 2 use
                // the phase-1 quotas and later years use the phase-2 quotas with TVPeriod set.
                bool phase1 = y <= w.LaengePhase1 - 1;
                wg.NextYear(y);
                ay.UmsatzWachstumsrate = wg.UmsatzWachstumsrate;
                ay.KostenWachstumsrate = wg.KostenWachstumsrate;
                ay.fkz = u.fremdkapitalzins;
                if (phase1)
                {
                    // The phase tax rate is scaled by the base rate steuersatz0.
                    ay.steuersatz = u.Steuersatz1 * u.steuersatz0;
                    ay.ausschuettungsquote = w.Ausschuettungsquote1;
                    ay.abschreibungsquote = w.Abschreibungsquote1;
                    ay.investitionsquoteGesamt = w.investitionsquoteGesamt1();
                    ay.TVPeriod = false;
                }
                else
                {
                    ay.steuersatz = u.Steuersatz2 * u.steuersatz0;
                    ay.ausschuettungsquote = w.Ausschuettungsquote2;
                    ay.abschreibungsquote = w.Abschreibungsquote2;
                    ay.investitionsquoteGesamt = w.investitionsquoteGesamt2();
                    ay.TVPeriod = true;
                }
                ay.Apply(itd, Ma);
            }
            // The grown chain is extended to the full number of simulated periods.
            return ((JASuccessorManager)itd.JAManager).ExtendedSequence(years);
        }
        /// <summary>
        /// The plan years followed by the growth years to the terminal value (the horizon as in
        /// <see cref="UWertFrameSingle"/>); NPS simulates the plan years only, NES one year. With credits
        /// one alternative per instrument mix (alternative 0 without derivatives, see CreateEffects), all
        /// twice under UAE, as in 042's HoldingFrame.
        /// </summary>
        public override void CreateAlternativen(IDocument doc, int years, SimSetup setup)
        {
            UWDocument d = new UWDocument(doc);
            var template = setup.PrepareTemplate.TemporaryTemplate;
            var sample = new JASequenceAlternativeManager("SimCopy", d.Planungen, 0, template);
            // No advance years under NES or NPS; otherwise LaengePhase1 plus the larger of Dauer
            // and LaengePhase1, but at least 5. Examples: LaengePhase1 3 and Dauer 10 give 13;
            // LaengePhase1 1 and Dauer 2 give 3, raised to 5.
            int adv = NES || NPS ? 0 : Math.Max(d.Wachstum.LaengePhase1 + Math.Max(d.UWParameter.Dauer, d.Wachstum.LaengePhase1), 5);
            // NES simulates one period; otherwise, for example, 5 plan years and 13 advance years
            // give 18 periods.
            int periods = NES ? 1 : d.Planungen.Length + adv;
            // With no advance years only the plan statements are used, cut to the period count.
            var seq = adv == 0 ? sample.Sequence.Take(periods) : CreateSequence(d.Wachstum, d.UWParameter, sample, template, periods, adv);
            int mixes = 1;
            // With credits each distinct, non-empty instrument bundle mix becomes one alternative,
            // at least one. The bundle set is put in the context under "Derivate".
            if (doc.Member.ContainsKey(KS.Kredite.ID))
            {
                var b = new InstrumentBuendelManager().NichtLeereNichtDoppelteBuendel(doc, 6, null);
                setup.Context["Derivate"] = b;
                mixes = Math.Max(b.MixCount, 1);
            }
            // Under UAE the loop runs twice as often: 3 mixes give 6 alternatives. The UAE checks
            // elsewhere compare the alternative index with MaxAlternatives / 2.
            for (int n = 0; n < mixes * (UAE ? 2 : 1); n++)
                JASequenceExtension.AddAlternative(setup, periods, new JANewSequence(setup.PrevPeriods, seq).Sequence2);
        }
        /// <summary>Konstruktoraufruf der Komponenten.</summary>
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            // Effects are created in this fixed component order, so effects registered earlier for
            // a period come before later ones.
            setup.Component["Fluctuation"].CreateEffects(setup, ini);
            if (setup.Component.Contains("Trigger"))
                setup.Component["Trigger"].CreateEffects(setup, ini);
            // Periods before OrgPeriods belong to the original plan and get AC and risk-factor
            // effects. Later periods copy the prior year and apply growth instead.
            if (ini.Period < ini.Parent.OrgPeriods)
            {
                if (setup.Component.Contains("AC"))
                    setup.Component["AC"].CreateEffects(setup, ini);
                // This uses the same template check that decided in CreateSetup whether the
                // risk-factor component was added.
                if (Gouvernour.Template.HasMember(Risikofaktor.RF.RFI.Name))
                    setup.Component["Risikofaktoren"].CreateEffects(setup, ini);
            }
            else
            {
                setup.Component["CopyVorjahr"].CreateEffects(setup, ini);
                if (setup.Component.Contains("Wachstum"))
                    setup.Component["Wachstum"].CreateEffects(setup, ini);
            }
            setup.Component["Schwankungen"].CreateEffects(setup, ini);
            setup.Component["SelfMultiply"].CreateEffects(setup, ini);
            setup.Component["RisikoSimulator"].CreateEffects(setup, ini);

            // Under UAE the terminal-value simulation runs only for the first half of the
            // alternatives.
            if (!UAE || ini.Alternative < setup.MaxAlternatives / 2)
                setup.Component["Endwert"].CreateEffects(setup, ini);// SimulationModel löst das Problem eines eigenständigen Simulationpfades und Errechnung von Endgröße 
            setup.Component["Risikoprofil"].CreateEffects(setup, ini);// SimulationModel Risikoprofil.
            if (!UAE || ini.Alternative < setup.MaxAlternatives / 2)
                setup.Component["FRResults"].CreateEffects(setup, ini);
            setup.Component["Cockpit"].CreateEffects(setup, ini);
            setup.Component["AllResults"].CreateEffects(setup, ini);
            setup.Component["Conditions"].CreateEffects(setup, ini);
            if (setup.Component.Contains("CustomCondition"))
                setup.Component["CustomCondition"].CreateEffects(setup, ini);
            if (setup.Component.Contains("UniversalImpact"))
                setup.Component["UniversalImpact"].CreateEffects(setup, ini);
            if (setup.Component.Contains("CustomProbability"))
                setup.Component["CustomProbability"].CreateEffects(setup, ini);
            setup.Component["UW"].CreateEffects(setup, ini);
            if (!UAE || ini.Alternative < setup.MaxAlternatives / 2)
                setup.Component["LResult"].CreateEffects(setup, ini);
            setup.Component["Normalizer"].CreateEffects(setup, ini);
            if (setup.Component.Contains("Kredite"))
            {
                setup.Component["Kredite"].CreateEffects(setup, ini);
                // Alternative 0 gets credits without derivatives or currency hedging; every
                // further alternative adds both.
                if (ini.Alternative > 0)
                {
                    setup.Component["Derivate"].CreateEffects(setup, ini);
                    setup.Component["Waehrungsabsicherung"].CreateEffects(setup, ini);
                }
            }
            if (!UAE || ini.Alternative < setup.MaxAlternatives / 2)
                setup.Component["Abort"].CreateEffects(setup, ini);
            setup.Component["IZ"].CreateEffects(setup, ini);
        }

        /// <summary>
        /// Das Ergebnis(-bereinigung)
        /// </summary>
        public override bool CreateResults(SimulationContext context, AlternativePeriod ini)
        {
            SimSetup setup = context.Get<SimSetup>(Ctx.Setup);
            // Under UAE the second half skips the base results, yet the plan results below are
            // requested for every alternative.
            if (!UAE || ini.Alternative < setup.MaxAlternatives / 2)
                if (!base.CreateResults(context, ini))
                    return false;
            ini.ResultInitializer.AddResult(new ResultRequest(Positionen.GKR_ROCE, ini) { Field = { Results = ResultType.Planungen } });
            ini.ResultInitializer.AddResult(new ResultRequest(Positionen.Gewinnvortrag, ini) { Field = { Results = ResultType.Planungen } });
            ini.ResultInitializer.AddResult(new ResultRequest(Positionen.EigenkapitalrenditeNachSteuern, ini) { Field = { Results = ResultType.Planungen } });
            ini.ResultInitializer.AddResult(new ResultRequest(Ergebnisbezug.PositionSteuersatz, ini) { Field = { Results = ResultType.Planungen } });
            // The split risk amount is requested only in period 0 and has a dummy source.
            if (ini.Period == 0)
                ini.ResultInitializer.AddResult(new ResultRequest(Positionen.RMSplitted, ini) { Field = { Results = ResultType.Splitted }, Source = new DummySource() });
            return true;
        }

        /// <summary>
        /// The valuation's reference and risk results count from the lower end (their losses), as UWComponent requests
        /// them, so the split year's risk amount (SplittedLoop) is read from the same end as the unsplit one.
        /// </summary>
        protected override bool ReverseQuantilNiveau(SimPrepareTemplate template, IPosition member)
        {
            // Reference and risk members are read from the lower end only after CreateSetup has
            // set uwp; before that the base rule applies.
            if (uwp != null && (member.Name == uwp.ergebnisbezug || member.Name == uwp.risikobezug))
                return true;
            return base.ReverseQuantilNiveau(template, member);
        }

        /// <summary>Die Initialtemplate der Frame </summary>
        public override SimSetup CreateSetup(IDocument doc, Evdavik.Framework.Simulation.SimSettings opt)
        {
            RDoc doc2 = new RDoc(doc);
            SimSetup setup = base.CreateSetup(opt);
            // the simulated statements use the simulation template of the JA configuration
            var sim = Evdavik.Services._GlobalTemplates.GlobalTemplates(Central.Instance).simtemplate;
            // The simulated statements use the simulation template of the global JA configuration.
            setup.SetTemplate(sim, sim);
            // The periods are checked before the read-only sequence of past statements is built
            // from the document.
            CheckPeriods(doc);
            setup.PrevPeriods = new JAROSequenceAlternativeManager("simulation", doc2.Jahresabschluesse, Evdavik.Services._GlobalTemplates.GlobalTemplates(Central.Instance).istreadonlytemplate).Sequence.AsArray1();
            setup.Context.Set(Ctx.RDoc, doc2);
            setup.Context.Set(Ctx.Document, doc);// hack
            // uwp must be set here, before any result templates are prepared, for
            // ReverseQuantilNiveau to see it.
            uwp = new UWDocument(doc).UWParameter;
            setup.Context.Set<FluctuationSet>(Evdavik.Fluctuation.Ftx.Planungsunsicherheiten, Risiken.EinjahresFrame.CreateSchwankungsSet("PU"));
            setup.AddComponent(new CustomFormulaComponent());

            if (doc.Member.ContainsKey(Evdavik.Aggr.Custom.Probability.ID))
                setup.AddComponent(new CustomProbabilityComponent(doc.Get(Evdavik.Aggr.Custom.Probability)) { name = "CustomProbability" });
            // Alternatives are created before the components are added, so the credit bundle set
            // is already in the context.
            CreateAlternativen(doc, -1, setup);
            setup.AddComponent(new FluctuationComponent() { name = "Fluctuation" });// IComponentunit und SimulationModel
            setup.AddComponent(new PlanschwankungenComponent(true) { name = "Schwankungen" });
            // The risk-factor and trigger components are added only when the template has their
            // members; CreateEffects looks them up under the same names.
            if (Gouvernour.Template.HasMember(Risikofaktor.RF.RFI.Name))
                setup.AddComponent(new Risikofaktor.RFComponent(setup.MaxPeriods) { name = "Risikofaktoren" });
            if (Gouvernour.Template.HasMember(Evdavik.Aggr.Custom.Trigger.Name))
                setup.AddComponent(new TriggerComponent() { name = "Trigger" });
            setup.AddComponent(new WachstumComponent() { name = "Wachstum" });
            setup.AddComponent(new RisikoSimulatorComponent(true, new RiskConverterMitWirkung(Central.Instance)) { name = "RisikoSimulator" });
            setup.AddComponent(new OneForAllComponent(new EffectSelfMultiply()) { name = "SelfMultiply" });
            setup.AddComponent(new OneForAllComponent(new EffectSachanlagen()) { name = "Sachanlagen" });
            setup.AddComponent(new ACComponent() { name = "AC" });
            setup.AddComponent(new RFConditionComponent() { name = "Conditions" });
            // DON'T MOVE TO oBERKLASSE
            setup.AddComponent(new LiquiditaetResultsComponent() { name = "LResult" });
            setup.AddComponent(new EndwertComponent() { name = "Endwert" }); // Die kennzahlenbasierte Simulation im Rumpfjahr TV
            setup.AddComponent(new UWComponent(this) { name = "UW" });// Unternehmenswert
            setup.AddComponent(new CockpitResultsComponent() { name = "Cockpit"}); // Bewertungsergebnisse jedes Szenario
            setup.AddComponent(new RisikoprofilComponent() { name = "Risikoprofil" });// Ergebnis der eigentlichen Simulation
            setup.AddComponent(new FinanzratingResultsComponent() { name = "FRResults" }); // Bewertungsergebnisse jedes Szenario
            // With credits the credit document is put into the context, and the three credit
            // components are registered under the names CreateEffects uses.
            if (doc.Member.ContainsKey("NORLEBEX.Kredite"))
            {
                setup.Context.Set<KreditDoc>(KS.KreditDoc, new KreditDoc(doc));
                setup.AddComponent(new KreditComponent() { name = "Kredite" });
                setup.AddComponent(new DerivateComponent() { name = "Derivate" });
                setup.AddComponent(new WaehrungsAbsicherungComponent() { name = "Waehrungsabsicherung" });
            }
            if (doc.Member.ContainsKey(Evdavik.Aggr.Custom.Condition.ID))
            {
                CustomConditionList conditions = doc.Get(Evdavik.Aggr.Custom.Condition);
                setup.AddComponent(new CustomConditionComponent(conditions) { name = "CustomCondition" });
            }
            if (doc.Member.ContainsKey(GR.ImpactData))
                setup.AddComponent(new UniversalImpactComponent() { name = "UniversalImpact" });
            setup.AddComponent(new AllResultsComponent() { name = "AllResults" });
            // The normalizer is chosen in this order: none if requested, the credit normalizer
            // when credits exist, otherwise the standard one. All three are registered as
            // "Normalizer".
            if (nonormalization)
                setup.AddComponent(new OneForAllComponent(new Evdavik.Aggr.NoNormalizer()) { name = "Normalizer" });
            else if (doc.Member.ContainsKey("NORLEBEX.Kredite"))
                setup.AddComponent(new UWertKreditNormalizerComponent() { name = "Normalizer" });
            else
                setup.AddComponent(new UwertNormalizerComponent() { name = "Normalizer" });
            setup.AddComponent(new IZComponent() { name = "IZ" });// Prognosecheck
            setup.AddComponent(new AbortComponent() { name = "Abort" });

            // Components are created only after every component has been added.
            setup.CreateComponents();
            return setup;
        }
        protected override Evdavik.Aggr.SimBase2 CreateSimulator(SimSetup setup)
        {
            // The splitted simulator receives this frame, and BeforeInit is attached so the
            // "aborted" stage exists before initialization.
            UWertSplitted multv = new UWertSplitted(setup, this);
            multv.BeforeInit += new SimBase.InitDelegate(BeforeInit);
            return multv;
        }
        public override void OrgPeriodsToSimPeriods(Alternative alt, Evdavik.Properties.ProviderTemplate t, SimulationContext context)
        {
            // Each run r gets its own array of statements for all periods of the alternative.
            for (int r = 0; r < alt.simperiods.GetLength(0); r++)
            {
                PropertyProvider[] ja = new PropertyProvider[alt.Periods];
                if (alt.orgperiods.Length != 0)
                    new JASequenceAlternativeManager("SimBuf", alt.orgperiods.Cast<Jahresabschluss>(), 0, (IPropertyProviderCreator)t).Sequence.CopyTo(ja, alt.orgperiods.Length);
                var vj = ((Jahresabschluss)ja[0]).Vorjahr;
                var neuerAufwand = context.Get<List<double>>(RI.CtxPraemien);
                // The context's premium list is indexed by alternative number. A nonzero entry for
                // this alternative is added to "sonstigeraufwand" in every period.
                if (neuerAufwand?.Count > 0 && alt.nr < neuerAufwand?.Count)
                {
                    for (int i = 0; i < ja.Length; i++)
                    {
                        if (neuerAufwand[alt.nr] != 0)
                            ja[i]["sonstigeraufwand"] += neuerAufwand[alt.nr];
                    }
                }
                // Periods beyond the original ones become successor statements. With no original
                // periods the first successor follows the last previous period; each later one
                // follows the statement before it.
                if (alt.Periods > alt.orgperiods.Length)
                {
                    for (int i = alt.orgperiods.Length; i < alt.Periods; i++)
                        if (i == 0)
                            ja[i] = new JASuccessorManager("SumBuf-Nachfolger", (Jahresabschluss)alt.prevperiods.Last(), (IPropertyProviderCreator)t, 0).Successor;
                        else
                            ja[i] = new JASuccessorManager("SumBuf-Nachfolger", (Jahresabschluss)ja[i - 1], null, 0).Successor;
                }
                // Every statement is pinned to its previous year before the array is stored for
                // run r.
                for (int i = 0; i < alt.Periods; i++)
                    if (ja[i] is Jahresabschluss ii)
                        ii.IsPrevPinned = true;
                alt.simperiods[r] = ja;
            }
        }
    }
}
