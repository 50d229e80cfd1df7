/*
 * Sets up and runs a restructuring simulation over annual statements. CreateSimulator fills a
 * SimSetup with the simulation template, the prior read-only statements and context entries, and
 * only then calls CreateAlternativen, which reads those entries back. CreateAlternativen registers
 * two alternatives: a copied plan sequence and a second copy that additionally carries the
 * document's measure modifications. Components are then added, and CreateEffects invokes them by
 * name in a fixed order. CreateResults registers the result series, and OrgPeriodsToSimPeriods
 * copies each alternative's original statements into per-row simulation buffers.
 */
using Evdavik;
// using Evdavik.Drawing;
using Evdavik.Aggr;
using Evdavik.BaseData;
using Evdavik.Documents;
using Evdavik.Sim;
using Evdavik.Framework;
using Evdavik.Framework.Simulation;
using System.Collections.Generic;
using Evdavik.DropZone;
using Evdavik.Fluctuation;
// using Evdavik.Erhebung;
using norlebex.Risiken;
using norlebex.UWert;
using Evdavik.Properties;
// using Evdavik.MProperties;
using Evdavik.Controls;
using Evdavik.Infrastructure.Attributes;
using System;
using norlebex.Risikofaktor;
using teldarel.data;
using System.Linq;
// using Evdavik.Sim.Dump;
// using Evdavik.Sim.CompositeValues;
using norlebex.KreditSpiegel;
namespace norlebex.Sanierung.Kredite
{
	[Frame("SaniYear", "Sanierungssimulation")]
	public class SanierungsFrame : AggregationFrame
	{
		/// <summary>
		/// Builds two plan sequences from the same planning data, applies the measures to only one
		/// of them, prefixes both with the setup's earlier periods and registers both as
		/// alternatives.
		/// </summary>
		public override void CreateAlternativen(IDocument doc, int years, SimSetup setup)
		{
			SaniDocument sanidoc = new SaniDocument(doc);
			// Set by CreateSimulator before this method runs, so calling it from anywhere else
			// requires the RDoc context entry to exist.
			IRDoc irdoc = setup.Context.Get<IRDoc>(Ctx.RDoc);

            JASequence seq;
            JASequence seq2;
			PropertyTemplate template = (PropertyTemplate)setup.PrepareTemplate.TemporaryTemplate;

            // With several plannings, each one becomes a period of the sequence; with one
            // planning, a single generated successor year is appended, so the sequence always has
            // at least two periods, matching Math.Max(2, ...) in CreateSimulator.
            if (irdoc.planungen.Length > 1 )
			{
                JASequenceAlternativeManager jaseqman1 = new JASequenceAlternativeManager("SimCopy", irdoc.planungen, years, template);
                seq = jaseqman1.Sequence;
                // The second sequence is built with no property template, unlike the first.
                JASequenceAlternativeManager jaseqman2 = new JASequenceAlternativeManager("SimCopy", irdoc.planungen, years, (IPropertyProviderCreator)null);
                seq2 = jaseqman2.Sequence;
            }
			else
			{
                JAAlternativeManager jaman1 = new JAAlternativeManager("SimCopy", sanidoc.planung, template);
                Jahresabschluss alt1 = jaman1.Alternative;
                // The successor is generated from alt1, so with one planning the sequence is the
                // plan year plus one derived year, e.g. years = 2.
                JASuccessorManager jasman1 = new JASuccessorManager("generiertes Folgejahr", alt1, template, 1);
                Jahresabschluss alt2 = jasman1.Successor;
                seq = new JASequence(new Jahresabschluss[] { alt1, alt2 });

                JAAlternativeManager jaman2 = new JAAlternativeManager("SimCopy", sanidoc.planung, (PropertyTemplate)null);
                Jahresabschluss alt3 = jaman2.Alternative;
                JASuccessorManager jasman2 = new JASuccessorManager("generiertes Folgejahr", alt3, (IPropertyProviderCreator)null, 1);
                Jahresabschluss alt4 = jasman2.Successor;
                seq2 = new JASequence(new Jahresabschluss[] { alt3, alt4 });
			}

            IPeriodModification massnahme = doc.Get<norlebex.Massnahmen.MassnahmenModification>(norlebex.Massnahmen.MN.MASSNAHMENMODIFIKATION);
            IPeriodModification restkosten = doc.Get<norlebex.Massnahmen.MassnahmenModificationRestkosten>(norlebex.Massnahmen.MN.MASSNAHMENRESTKOSTEN);
			IPeriodModification ekupdate = doc.Get<IPeriodModification>(norlebex.UWert.VC.EKMODIFIKATION);

            // Each of the three modifications is optional and is added only when the document
            // holds it; an empty list is still applied.
            ModificationList modlist = new ModificationList(Central.Instance.Get<ILocalizeString>(Evdavik.Sole.Translator)["SichereMassnahmen"]);
			if (massnahme != null)
				modlist.Add(massnahme);
			if (restkosten != null)
				modlist.Add(restkosten, 0, 0);
			if (ekupdate != null)
				modlist.Add(ekupdate);
			// Only seq receives the modifications; seq2 stays an unmodified copy of the plan.
			modlist.Apply(seq);

			// setup.PrevPeriods must already be set, which CreateSimulator does before calling
			// this method.
			seq2 = new JANewSequence(setup.PrevPeriods, seq2).Sequence2;
			seq = new JANewSequence(setup.PrevPeriods, seq).Sequence2;

            // seq2 is registered before seq, so the unmodified alternative comes first in the
            // setup's alternative order.
            setup.AddAlternative(years, seq2);
            setup.AddAlternative(years, seq);
		}

		/// <summary>
		/// Invokes each registered component's effects by name in a fixed order; every name used
		/// here must have been added in CreateSimulator, or the lookup runs against a missing
		/// component.
		/// </summary>
		public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
		{
			setup.Component["Fluctuation"].CreateEffects(setup, ini);
			setup.Component["Risikofaktoren"].CreateEffects(setup, ini);
			setup.Component["Schwankungen"].CreateEffects(setup, ini);
			setup.Component["SaniSchwankungen"].CreateEffects(setup, ini);
			setup.Component["AC"].CreateEffects(setup, ini);
			setup.Component["SABA"].CreateEffects(setup, ini);
			setup.Component["SelfMultiply"].CreateEffects(setup, ini);
			setup.Component["Kredite"].CreateEffects(setup, ini);
			setup.Component["Verzicht"].CreateEffects(setup, ini);
			setup.Component["RisikoSimulator"].CreateEffects(setup, ini);
			setup.Component["Normalizer"].CreateEffects(setup, ini);
			setup.Component["FRResults"].CreateEffects(setup, ini);
			setup.Component["AllResults"].CreateEffects(setup, ini);
			setup.Component["Conditions"].CreateEffects(setup, ini);
			// Checked because CreateSimulator adds this component only when the document contains
			// a custom condition list.
			if (setup.Component.Contains("CustomCondition"))
				setup.Component["CustomCondition"].CreateEffects(setup, ini);
			setup.Component["Abort"].CreateEffects(setup, ini);
		}

		/// <summary>
		/// Positions requested with their default field settings in CreateResults; the string
		/// literals convert implicitly to KnownPosition&lt;double&gt;.
		/// </summary>
		public static KnownPosition<double>[] snames { get; } = new KnownPosition<double>[] {
					"EBIT", "ErgebnisVorSteuer", "verbindlichkeitenBanken", "Jahresueberschuss", "betriebsnotwendigesVermoegenCE", "eigenkapitalquotewirtschaftlichbereinigt"
				};

		/// <summary>
		/// Positions passed through CreateRequest in CreateResults, in addition to the snames
		/// series.
		/// </summary>
		public static KnownPosition<double>[] WACCParameters { get; } = new KnownPosition<double>[] {
                    "pensionsrueckstellungen", "verzinslicheVerbindlichkeiten", "betriebsnotwendigesVermoegenCE", "eigenkapital", "finanzrating",
                    "fremdkapital", "zinsaufwendungen", "EBIT", "umsatz", "Jahresueberschuss", "eigenkapitalquote", "nettobankverbindlichkeiten", "freecashflow"
				};

        /// <summary>
        /// Replaces the value for aborted runs for the two rating positions (5 and 1); every other
        /// position keeps the base value.
        /// </summary>
        protected override double AbortedValue(SimPrepareTemplate template, IPosition member)
        {
            if (IPositionComparer.Instance.Equals(member, Positionen.Finanzrating))
                return 5;
            else if (IPositionComparer.Instance.Equals(member, Positionen.FinanzratingPD2))
                return 1;

            return base.AbortedValue(template, member);
        }

        /// <summary>
        /// FinanzratingPD2 follows the quantile direction configured for Finanzrating instead of
        /// having its own.
        /// </summary>
        protected override bool ReverseQuantilNiveau(SimPrepareTemplate template, IPosition member)
        {
            if (IPositionComparer.Instance.Equals(member, Positionen.FinanzratingPD2))
                return base.ReverseQuantilNiveau(template, Positionen.Finanzrating);

            return base.ReverseQuantilNiveau(template, member);
        }

        /// <summary>
        /// Nothing is added when the base registration fails; otherwise the snames, the PD series,
        /// the WACC parameters, the risk reference position and EBITDA are added on top of the base
        /// results.
        /// </summary>
        public override bool CreateResults(SimulationContext context, AlternativePeriod ini)
        {
            if (!base.CreateResults(context, ini))
                return false;

            SimPrepareTemplate pretemp = context.Get<SimSetup>(Ctx.Setup).PrepareTemplate;
            foreach (KnownPosition<double> sname in snames)
            {
                ResultRequest req = new ResultRequest(sname.Name, ini);
                req.Field.ReverseNiveau = ReverseQuantilNiveau(pretemp, sname);
                ini.ResultInitializer.AddResult(req);
            }

            // The result is registered under FinanzratingPD2 but takes its values from the
            // FinanzratingPD property, without quantiles and without aborted runs.
            ResultRequest fpdreq = new ResultRequest(Positionen.FinanzratingPD2.Name, ini);
            fpdreq.Field.MitQuantilen = false;
            fpdreq.Field.ReverseNiveau = ReverseQuantilNiveau(pretemp, Positionen.FinanzratingPD2);
            fpdreq.Field.ExcludeAborted = true;
            fpdreq.Source = new PropertyValueSource(Positionen.FinanzratingPD.Name);
            ini.ResultInitializer.AddResult(fpdreq);

            foreach (KnownPosition<double> p in WACCParameters)
            {
                ResultRequest req = CreateRequest(pretemp, p, ini); ;
                ini.ResultInitializer.AddResult(req);
            }

            UWDocument uwdoc = new UWDocument(context.Get<IDocument>(Ctx.Document));
            // The risk reference position comes from the document's UW parameters, so it varies
            // per document rather than being fixed in WACCParameters.
            ResultRequest req1 = CreateRequest(pretemp, ((GenericPosition)uwdoc.UWParameter.risikobezug), ini);
            ini.ResultInitializer.AddResult(req1);

            ResultRequest ebitdareq = new ResultRequest("EBITDA", ini);
            ebitdareq.Field.ReverseNiveau = false;
            // Aborted runs count as 0 for EBITDA, and its quantile direction is set explicitly to
            // not reversed.
            ebitdareq.Field.AbortedValue = 0;
            ebitdareq.Field.Results = Evdavik.DropZone.ResultType.Extend;
            ini.ResultInitializer.AddResult(ebitdareq);

            return true;
        }

		/// <summary>
		/// Order matters here: template and prior periods first, then context entries, then
		/// alternatives, then components, and CreateComponents before the simulator is built from
		/// the setup.
		/// </summary>
		public override SimBase2 CreateSimulator(IDocument doc, SimSettings opt)
		{
			RDoc irdoc = new RDoc(doc);
            SimSetup setup = CreateSetup(opt);
            // the simulated statements use the simulation template of the JA configuration (as 037/084 frames)
            var sim = GlobalTemplates.Templates.simtemplate;
            setup.SetTemplate(sim, sim);

			CheckPeriods(doc);

            // The prior years are copied through the read-only template and become
            // setup.PrevPeriods, which CreateAlternativen prepends to both sequences.
            setup.PrevPeriods = new JAROSequenceAlternativeManager("simulation", irdoc.Jahresabschluesse.ItemArray, GlobalTemplates.Templates.istreadonlytemplate).Sequence.AsArray1();

			setup.Context.Set<IRDoc>(Ctx.RDoc, irdoc);
			setup.Context.Set<IDocument>(Ctx.Document, doc);
			setup.Context.Set<KreditDoc>(KS.KreditDoc, new KreditDoc(doc));
			setup.Context.Set<FluctuationSet>(Ftx.Planungsunsicherheiten, EinjahresFrame.CreateSchwankungsSet("PU"));
			setup.Context["SaniSchwankung"] = EinjahresFrame.CreateSchwankungsSet("SaniSchwankung");

			// At least two years are simulated, e.g. one planning gives 2 and three plannings give
			// 3.
			CreateAlternativen(doc, Math.Max(2, irdoc.planungen.Length), setup);
			setup.AddComponent(new RisikoSimulatorComponent(true, new RiskConverterMitWirkung(Central.Instance)) { name = "RisikoSimulator" });
			setup.AddComponent(new FluctuationComponent { name = "Fluctuation" });
			setup.AddComponent(new RFComponent(setup.MaxPeriods) { name = "Risikofaktoren" });
			setup.AddComponent(new PlanschwankungenComponent(true) { name = "Schwankungen" });
			setup.AddComponent(new SaniSchwankungenComponent { name = "SaniSchwankungen" });
			setup.AddComponent(new OneForAllComponent(new Evdavik.Sim.EffectSelfMultiply()) { name = "SelfMultiply" });
			setup.AddComponent(new ACComponent { name = "AC" });
			setup.AddComponent(new SecondRunComponent { name = "SecondRun" });
			setup.AddComponent(new OneForAllComponent(new EffectSachanlagen()) { name = "SABA" });
			setup.AddComponent(new SaniNormalizerComponent { name = "Normalizer" });
			setup.AddComponent(new SaniConditionComponent { name = "Conditions" });
			setup.AddComponent(new AbortComponent { name = "Abort" });
			setup.AddComponent(new teldarel.MJPlanung.FinanzratingResultsComponent { name = "FRResults" });
			if (doc.Member.ContainsKey(Custom.Condition.ID))
			{
				CustomConditionList customs = doc.Get<CustomConditionList>(Custom.Condition);
				setup.AddComponent(new CustomConditionComponent(customs) { name = "CustomCondition" });
			}
			setup.AddComponent(new AllResultsComponent { name = "AllResults" });
			setup.AddComponent(new KreditComponent { name = "Kredite" });
			setup.AddComponent(new VerzichtComponent { name = "Verzicht" });
			setup.CreateComponents();

			return CreateSimulator(setup);
		}

		/// <summary>
		/// The discount parameters combine the document's term-structure discount factor with an
		/// overhang computed from the start date of the first planning, so at least one planning
		/// must exist.
		/// </summary>
		protected override SimBase2 CreateSimulator(SimSetup setup)
		{
			IRDoc irdoc = setup.Context.Get<IRDoc>(Ctx.RDoc);
			SaniData sanidata = setup.Context.Get<IDocument>(Ctx.Document).Get<SaniData>(Sani.Data);
			SaniParameter saniparam = sanidata.SaniParameter;

			return new SaniJahresabschluss(setup, setup.Context.Get<SaniSecondRun>(SecondRunComponent.ctxSecondRun), new DiskontParam(sanidata.Zinsstruktur.DiskontFaktor(), saniparam.Ueberhang(irdoc.planungen[0].startdate)));
		}

        /// <summary>
        /// For every row of the simulation buffer, fresh copies of the original statements are
        /// made, so rows do not share providers.
        /// </summary>
        public override void OrgPeriodsToSimPeriods(Alternative alt, ProviderTemplate template, SimulationContext context)
        {
            PropertyTemplate temp = (PropertyTemplate)template;
            for (int i = 0; i < alt.simperiods.GetLength(0); i++)
            {
                PropertyProvider[] simperiods = new PropertyProvider[alt.Periods];
                new JASequenceAlternativeManager("SimBuf", alt.orgperiods.Cast<Jahresabschluss>(), 0, temp).Sequence.CopyTo(simperiods, alt.orgperiods.Length);
                // Premiums, when present, raise other expenses in every period by the premium of
                // this alternative's number; a zero premium and alternatives past the list are skipped.
                List<double> praemien = context.Get<List<double>>(RI.CtxPraemien);
                if (praemien != null && alt.nr < praemien.Count && praemien[alt.nr] != 0)
                {
                    for (int sim = 0; sim < simperiods.Length; sim++)
                        simperiods[sim]["sonstigeraufwand"] += praemien[alt.nr];
                }
                // Slots beyond the original statements are filled one after another, each derived
                // from the slot before it; e.g. 2 original periods and 5 total periods generate
                // slots 2, 3 and 4.
                if (alt.Periods > alt.orgperiods.Length)
                {
                    for (int sim = alt.orgperiods.Length; sim < alt.Periods; sim++)
                    {
                        JASuccessorManager jasucman3 = new JASuccessorManager("SumBuf-Nachfolger", (Jahresabschluss)simperiods[sim - 1], (IPropertyProviderCreator)null, 1);
                        simperiods[sim] = jasucman3.Successor;
                    }
                }
                alt.simperiods[i] = simperiods;
            }
        }
	}
}
