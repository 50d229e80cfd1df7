/*
 * Runs a yearly risk-factor simulation of a company's financial statements. CreateSetup builds the
 * setup and fills its context with the document, a KreditDoc and planning fluctuations. It then
 * creates the alternatives, registers named components and calls CreateComponents. For each
 * period, CreateEffects runs those components in a fixed order, which depends on whether the
 * period is an original one and whether the alternative is the base one. It then swaps in an
 * illiquidity condition, while CreateResults adjusts the requested results.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Fluctuation;
using Evdavik.Framework.Simulation;
// using Evdavik.Framework.Prognose;
// using Evdavik.Framework.Expr;
using Evdavik.Sim;
using Evdavik.Aggr;
using Evdavik.Algebra;
using Evdavik.Services;
using teldarel.data;
using Evdavik.Algebra.Collections;

// (unused) using UPDokument = norlebex.uprofil.data.UProfilDoc;
// (unused) using RFResultsGlobal = norlebex.Risikofaktor.RFResultsGlobal;
using norlebex.Risiken;
using norlebex.KreditSpiegel;
using norlebex.Massnahmen;

namespace norlebex.FinanzNav
{
    [Evdavik.Infrastructure.Attributes.Frame("RFYear","Finanznavigator Simulation")]
	public class RFFrame : norlebex.Risiken.AggregationFrame
	{
        public string[] ikratingnames= new string[] {"Eigenmittelquote3", "UVS", "KRU", "EBITDA4", "Zinsdeckung", "Unternehmensrentabilitaet3"};

        protected RFFrame()
        {}

		/// <summary>
		/// Adds one alternative per instrument bundle mix, all from the same statement sequence.
		/// With MixCount 4, the call before the loop adds alternative 0 and the loop adds three
		/// more, giving four; a MixCount of 0 or 1 still yields one. It reads the KreditDoc from
		/// setup.Context, so CreateSetup must store that first.
		/// </summary>
		public override void CreateAlternativen(Evdavik.Documents.IDocument doc, int years, Evdavik.Sim.SimSetup setup)
		{
            RatNavBuendelManager buendelMan = new RatNavBuendelManager();
            System.Text.StringBuilder missingNames = new System.Text.StringBuilder();
            // Unresolved bundle names are appended to missingNames rather than stopping the run;
            // they are only shown in a message box.
            InstrumentenBuendel buendel = buendelMan.NichtLeereNichtDoppelteBuendel(doc,6, missingNames);
            if (missingNames.ToString() != "") System.Windows.Forms.MessageBox.Show(missingNames.ToString());
            KreditDoc kdoc = setup.Context.Get<KreditDoc>(KS.KreditDoc);

            // Stored under Derivate so that components can read the bundle from the context.
            setup.Context["Derivate"] = buendel;
            JASequence sequ = new JASequenceAlternativeManager(
                "SimCopy", kdoc.Planungen.ItemArray, 5, null).Sequence;
            var massilManModifi = doc.Get(norlebex.Massnahmen.MN.MASSNAHMENMODIFIKATION);
            var massilManModifiRest=doc.Get(norlebex.Massnahmen.MN.MASSNAHMENRESTKOSTEN);
            // Measure modifications are applied only when the document holds them, and the
            // remaining-cost list only when it also exists. Both act on the planned sequence
            // before the previous periods are prepended.
            if (massilManModifi != null)
            {
                ModificationList li = new ModificationList(Evdavik.Central.Instance.Translator()["SichereMassnahmen"]);
                li.Add(massilManModifi);
                if(!(massilManModifiRest==null)) li.Add(massilManModifiRest, 0,0);
                li.Apply(sequ);
            }
            // Puts setup.PrevPeriods, the actual years set in CreateSetup, ahead of the plan
            // years.
            sequ = new JANewSequence(setup.PrevPeriods, sequ).Sequence2;
            setup.AddAlternative(years, sequ);
            for (int n = 1; n < buendel.MixCount; n++) setup.AddAlternative(years, sequ);
        }

		/// <summary>
		/// Every name used here must match a component registered in CreateSetup. The order runs
		/// fluctuations first, then original-period effects or a copy of the previous year, then
		/// credit and asset effects, and finally conditions, normalization and results.
		/// </summary>
		public override void CreateEffects(Evdavik.Sim.SimSetup setup, Evdavik.Sim.AlternativePeriod ini)
		{
            int year = ini.Period; 
            setup.Component["Fluctuation"].CreateEffects(setup, ini);
            setup.Component["Schwankungen"].CreateEffects(setup, ini);
            // Periods below OrgPeriods get the AC, risk-factor and foreign-currency effects; later
            // periods take the previous year's values through CopyVorjahr instead.
            if (year < ini.Parent.OrgPeriods) {
                setup.Component["AC"].CreateEffects(setup, ini);
                setup.Component["Risikofaktoren"].CreateEffects(setup, ini);
                setup.Component["Fremdwaehrung"].CreateEffects(setup, ini);
            } else 
                setup.Component["CopyVorjahr"].CreateEffects(setup, ini);

            setup.Component["SelfMultiply"].CreateEffects(setup, ini);
            setup.Component["RisikoSimulator"].CreateEffects(setup, ini);
            setup.Component["Kredite"].CreateEffects(setup, ini);
            // Alternative 0 gets only the asset effects. The other alternatives also get
            // derivatives, leasing and currency hedging before the assets.
            if(ini.Alternative==0) setup.Component["Anlagen"].CreateEffects(setup, ini);
            else
            {
                setup.Component["Derivate"].CreateEffects(setup, ini);
                setup.Component["Leasing"].CreateEffects(setup, ini);
                setup.Component["Waehrungsabsicherung"].CreateEffects(setup, ini);
                setup.Component["Anlagen"].CreateEffects(setup, ini);
            }
            setup.Component["Conditions"].CreateEffects(setup, ini);
            setup.Component["Normalizer"].CreateEffects(setup, ini);
            setup.Component["FRResults"].CreateEffects(setup, ini);
            setup.Component["AllResults"].CreateEffects(setup, ini);

            // Must follow the Normalizer component, whose CreateEffects sets ini.Normalizer and
            // its ComputeZinsaufwand. That interest-expense object is passed as the credit-line
            // provider, together with the KreditDoc's dispo parameters.
            IlliquiditaetDispo cond = new IlliquiditaetDispo((LiquiditaetsParameter)setup.Context.Get<KreditDoc>(KS.KreditDoc).Dispoparameter, (ini.Normalizer as Normalizer).ComputeZinsaufwand as IDispoRahmenProvider);
            ini.ConditionInitializer.ReplaceConditionSource(cond);
        }

        public override bool CreateResults(SimulationContext context, AlternativePeriod ini)
        {
            if (!base.CreateResults(context, ini))
                return false;

            var req = new ResultRequest("EBIT", ini);
            req.Field.AbortedValue = 0.0;
            req.Field.ReverseNiveau = false;
            ini.ResultInitializer.AddResult(req);
           
            // Any existing finanzrating request is dropped first, so the one added below, which
            // reports RatingOnCancel for aborted runs, is the only one.
            ini.ResultInitializer.RemoveResult("finanzrating");
            req = new ResultRequest("finanzrating", ini);
            req.Field.AbortedValue = teldarel.data.GewichteFinanzrating.CurrentInstance.RatingOnCancel;
            req.Field.ReverseNiveau = false;
            ini.ResultInitializer.AddResult(req);

            // finanzrating_vorjahr is removed only when a request of that name exists.
            if (ini.ResultInitializer.Requests.Where(x => x.Name == "finanzrating_vorjahr").Any())
                ini.ResultInitializer.RemoveResult("finanzrating_vorjahr");
            return true;
        }

		/// <summary>
		/// Order matters here. The context entries must be set before CreateAlternativen, which
		/// reads the KreditDoc. All components and alternatives must exist before CreateComponents,
		/// because the normalizer component sizes its tables from the alternatives and their period
		/// counts.
		/// </summary>
		public override Evdavik.Sim.SimSetup CreateSetup(Evdavik.Documents.IDocument doc, SimSettings opt)
		{
			RDoc rdoc = new RDoc(doc);
			SimSetup setup		= base.CreateSetup(opt);
            // the simulated statements use the simulation template of the JA configuration (as the other frames)
            var sim = Evdavik.Central.Instance.GlobalTemplates().simtemplate;
            setup.SetTemplate(sim, sim);
            CheckPeriods(doc);

            // The actual statements, read through the read-only template, become the previous
            // periods that CreateAlternativen prepends to each alternative.
            setup.PrevPeriods = new JAROSequenceAlternativeManager("simulation", rdoc.Jahresabschluesse, Evdavik.Central.Instance.GlobalTemplates().istreadonlytemplate).Sequence.AsArray1();

            setup.Context.Set<IRDoc>(Ctx.RDoc, rdoc);
            setup.Context.Set<Evdavik.Documents.IDocument>(Ctx.Document, doc);
            setup.Context.Set<KreditDoc>(KS.KreditDoc, new KreditDoc(doc));

            setup.Context.Set<FluctuationSet>(Ftx.Planungsunsicherheiten, norlebex.Risiken.EinjahresFrame.CreateSchwankungsSet("PU"));
            // Simulated years are the smaller of the configured RFJahre and the number of plans;
            // for example, RFJahre 5 with three plans gives 3.
            CreateAlternativen(doc, Math.Min(norlebex.Risikofaktor.RFSetup.Configuration.RFJahre, rdoc.planungen.Length), setup);
            // These names are the keys CreateEffects passes to setup.Component, so renaming one
            // here needs the same change there.
            setup.AddComponent(new RisikoSimulatorComponent(true
                , new RiskConverterMitWirkung(Evdavik.Central.Instance) { })
                { name = "RisikoSimulator" });

            setup.AddComponent(new Evdavik.Fluctuation.FluctuationComponent() { name = "Fluctuation" });
            setup.AddComponent(new PlanschwankungenComponent(true) { name = "Schwankungen" });

            setup.AddComponent(new norlebex.Risikofaktor.RFComponent(setup.MaxPeriods) { name = "Risikofaktoren" });

            setup.AddComponent(new Evdavik.Sim.OneForAllComponent(new EffectSelfMultiply()) { name = "SelfMultiply" });
            setup.AddComponent(new Evdavik.Sim.OneForAllComponent(new EffectCopyVorjahr(rdoc.Jahresabschluesse.letzter())) { name = "CopyVorjahr" });
            setup.AddComponent(new Evdavik.Sim.OneForAllComponent(new EffectSachanlagen()) { name = "Sachanlagen" });
            setup.AddComponent(new Evdavik.Aggr.ACComponent() { name = "AC" });

            setup.AddComponent(new RFNormalizerComponent() { name = "Normalizer" });
            setup.AddComponent(new Divers.RFConditionComponent() { name = "Conditions" });
            setup.AddComponent(new teldarel.MJPlanung.FinanzratingResultsComponent() { name = "FRResults" });
            setup.AddComponent(new AllResultsComponent() { name = "AllResults" });
            setup.AddComponent(new KreditComponent() { name = "Kredite" });
            setup.AddComponent(new norlebex.KreditSpiegel.DerivateComponent() { name = "Derivate" });
            setup.AddComponent(new AnlagespiegelComponent() { name = "Anlagen" });
            setup.AddComponent(new LeasingComponent() { name = "Leasing" });
            setup.AddComponent(new FremdwaehrungComponent() { name = "Fremdwaehrung" });
            setup.AddComponent(new norlebex.KreditSpiegel.WaehrungsAbsicherungComponent() { name = "Waehrungsabsicherung" });

            setup.CreateComponents();
            
			return setup;
		}

        protected override SimBase2 CreateSimulator(SimSetup setup)
        {
            // Uses the threaded factor inventory held in the context under RF.TFI and the
            // configured currencies.
            return new norlebex.Risikofaktor.RFJahresabschluss(setup
                , setup.Context.Get<norlebex.Risikofaktor.IThreadedFaktoreninventar>(norlebex.Risikofaktor.RF.TFI)
                , norlebex.Risikofaktor.RFSetup.Configuration.waehrungen);
        }

        /// <summary>
        /// For each alternative row of simperiods, builds an array of w.Periods statements. It
        /// fills the array from a SimBuf sequence, zeroes selected interest and bank-liability
        /// fields and sets IsPrevPinned, then stores the array back in that row.
        /// </summary>
        public override void OrgPeriodsToSimPeriods(Alternative w, Evdavik.Properties.ProviderTemplate t, SimulationContext context)
        {
            for (int alternative = 0; alternative < w.simperiods.GetLength(0); alternative++)
            { 
                Evdavik.Properties.PropertyProvider[] jas = new Evdavik.Properties.PropertyProvider[w.Periods];
                var pjas = new Jahresabschluss[w.Periods];
                Array.Copy(w.orgperiods, pjas, w.orgperiods.Length);

                // When there are more periods than original ones, each extra period is made as the
                // successor of the one before it, so the chain must be filled in index order.
                if (w.Periods > w.orgperiods.Length) { 
                    for (int n = w.orgperiods.Length; n < w.Periods; n++)
                        pjas[n]= new JASuccessorManager("SumBuf-Nachfolger", pjas[n - 1]).Successor;
                }
                
                new JASequenceAlternativeManager("SimBuf", pjas, 0, (Evdavik.Properties.PropertyTemplate)t).Sequence.CopyTo(jas, w.orgperiods.Length);
                
                if (w.Periods > w.orgperiods.Length) { 
                    for (int n = w.orgperiods.Length; n < w.Periods; n++)
                        jas[n] = new JASuccessorManager("SumBuf-Nachfolger", (Jahresabschluss)jas[n - 1]).Successor;
                }

                // A field is zeroed only where its template marks it writeable.
                for (int n = 0; n < w.Periods; n++)
                {
                    if(jas[n].Template.GetTemplate("zinsaufwendungenNoNDispo").Writeable)
                     jas[n]["zinsaufwendungenNonDispo"] = 0.0;
                    if (jas[n].Template.GetTemplate("kurzfristigeBankverbindlichkeiten").Writeable)
                        jas[n]["kurzfristigeBankverbindlichkeiten"] = 0.0;
                    if (jas[n].Template.GetTemplate("langfristigeBankverbindlichkeiten").Writeable)
                        jas[n]["langfristigeBankverbindlichkeiten"] = 0.0;
                    if (jas[n].Template.GetTemplate("zinsertraegeLiMi").Writeable)
                        jas[n]["zinsertraegeLiMi"] = 0.0;
                }
                for (int n = 0; n < w.Periods; n++)
                    if (jas[n] is Jahresabschluss)   ((Jahresabschluss)jas[n]).IsPrevPinned = true;

                w.simperiods[alternative] = jas;
            }
        }
    }
}
