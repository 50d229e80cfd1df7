/*
 * Builds a group simulation in which, unless the document holds credit data, each affiliate
 * document becomes one alternative and one further alternative carries the consolidated holding.
 * CreateSetup loads the affiliate documents and stores them in the context as "doc"+index, with
 * the holding document at the next index. It then calls CreateAlternativen and registers the named
 * components, finishing with CreateComponents. CreateEffects and CreateResults branch on the
 * alternative index: indices below the affiliate count get the per-company effects and results,
 * while the holding index gets only aggregation. CreateSimulator hooks BeforeInit and
 * OnBeforeCompile, and OrgPeriodsToSimPeriods turns each alternative's periods into simulation
 * periods linked to one parameter object.
 */
using norlebex.IZ;
using norlebex.KreditSpiegel;
using norlebex.Massnahmen;
using norlebex.Risiken;
using norlebex.Risikofaktor;
// using norlebex.uprofil.data;
using norlebex.UWert;
using teldarel;
using teldarel.data;
using teldarel.MJPlanung;
using Evdavik;
using Evdavik.Aggr;
// using Evdavik.Aggr.CustomFormulas;
using Evdavik.Algebra;
using Evdavik.Algebra.Optimization;
using Evdavik.Compiler;
// using Evdavik.Compiler.Evaluated;
using Evdavik.Controls;
// using Evdavik.DropZone.Data;
using Evdavik.Services;
using Evdavik.Documents;
using Evdavik.Fluctuation;
using Evdavik.Framework;
// using Evdavik.Framework.Configurer.Data;
using Evdavik.Framework.Simulation;
// using Evdavik.Generic;
using Evdavik.Infrastructure;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Properties;
using Evdavik.Sim;
using static Evdavik.Sim.Effect;
// using Evdavik.Sim.Masks;
// using Evdavik.Sim.Reporter;
// using Evdavik.Sim.Reporter.Bins.Auto;
// using Evdavik.Sim.Reporter.ResultData;
// using Evdavik.Sim.Reporter.ResultData.History;
// using Evdavik.Sim.Results;
// using Evdavik.Sim.Roof;
// using Evdavik.TCS;
// using Evdavik.TCS.Cursive;
using Evdavik.Tools;
// using Evdavik.UI.ViewOptions;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace norlebex.Holding
{
	[Frame("Holding", "Konzern-Simulation")]
	public class HoldingFrame : AggregationFrame
	{
		/// <summary>
		/// When set, CreateSetup registers a NoNormalizer as "Normalizer" instead of the
		/// credit-aware or the plain normalizer.
		/// </summary>
		public bool nonormalization;

		[ExternalSwitch("Konzern, kein Ausfall der Töchter")]
		public static bool Konzern;

		/// <summary>
		/// Attached to the simulator in CreateSimulator; registers the aborted stage before
		/// initialization.
		/// </summary>
		private void BeforeInit(SimBase sender, Evdavik.Sim.Effect.Initializer ini)
		{
			ini.StageManager.Register(StageID.aborted);
		}

		/// <summary>
		/// Extends the plan sequence by adv forecast years and returns the sequence extended to
		/// years periods. With growth parameters, every added year is a successor of the previous
		/// one, adjusted by the generator's rates and phase-dependent ratios. Without them, or when
		/// adv is 0, the template's successor manager builds the adv years.
		/// </summary>
		protected static IEnumerable<Jahresabschluss> CreateSequence(WachstumsParameter w, UnternehmenswertParameter u, JASequenceAlternativeManager sample, Evdavik.Properties.IPropertyProviderCreator template, int years, int adv)
			{
				if (w!=null&&adv>0)
				{
					ModificationContext mc=new ModificationContext();
					Jahresabschluss vj=sample.Sequence.Last();
					WachstumsGenerator wg=new WachstumsGenerator(w, vj);

					bool tvpm=false;
					// The loop resets the growth rates, interest, tax, payout, depreciation, total
					// investment ratio and TVPeriod before every Apply.
					norlebex.UWert.AdvanceYear ad=new norlebex.UWert.AdvanceYear(double.NaN, double.NaN, w.Ausschuettungsquote2, u.fremdkapitalzins, u.Steuersatz*u.steuersatz0, w.Abschreibungsquote2, w.Investitionsquote1, tvpm, w.Investitionszeitpunkt1);
					for (int i=0; i<adv; i++)
					{
						// Each year starts as a new successor of the previous statement, so after
						// the loop vj is the last advanced year, and its manager yields the
						// returned sequence.
						vj=new JASuccessorManager("Advance", vj).Successor;

						// Phase 1 is the first LaengePhase1 advanced years. With LaengePhase1=3
						// and adv=5, i=0..2 use the phase-1 ratios and i=3,4 use the phase-2
						// ratios with TVPeriod set.
						bool tvp=i<=w.LaengePhase1-1;

						// NextYear runs before the rates are read, so each year uses the rates
						// generated for index i.
						wg.NextYear(i);

						ad.UmsatzWachstumsrate=wg.UmsatzWachstumsrate;
						ad.KostenWachstumsrate=wg.KostenWachstumsrate;
						ad.fkz=u.fremdkapitalzins;

						if (tvp)
						{
							ad.steuersatz=u.Steuersatz1*u.steuersatz0;
							ad.ausschuettungsquote=w.Ausschuettungsquote1;
							ad.abschreibungsquote=w.Abschreibungsquote1;
							ad.investitionsquoteGesamt=w.investitionsquoteGesamt1();
							ad.TVPeriod=false;
						}
						else
						{
							ad.steuersatz=u.Steuersatz2*u.steuersatz0;
							ad.ausschuettungsquote=w.Ausschuettungsquote2;
							ad.abschreibungsquote=w.Abschreibungsquote2;
							ad.investitionsquoteGesamt=w.investitionsquoteGesamt2();
							ad.TVPeriod=true;
						}

						ad.Apply(vj, mc);
					}

					return ((JASuccessorManager)vj.JAManager).ExtendedSequence(years);				}
				else
				{
					return new JASuccessorManager("SimAdvance", sample.Sequence.Last(), template, adv).ExtendedSequence(years);
				}
			}

		/// <summary>
		/// Adds the simulation alternatives to setup. With credit data, there is one alternative
		/// per instrument-bundle mix, and the method returns early. Otherwise there is one
		/// alternative per affiliate, plus a final alternative with the affiliates' actuals summed
		/// by their multipliers.
		/// </summary>
		public override void CreateAlternativen(IDocument doc, int alternativen, Evdavik.Sim.SimSetup setup)
		{
			UWDocument uwd=new UWDocument(doc);

			MassnahmenModification mm=doc.Get<MassnahmenModification>(MN.MASSNAHMENMODIFIKATION);
			MassnahmenModificationRestkosten mmrest=doc.Get<MassnahmenModificationRestkosten>(MN.MASSNAHMENRESTKOSTEN);

			// Collects the measure modifications; the remaining-cost modification is added with
			// the two extra arguments 0, 0.
			ModificationList mod=new ModificationList(Evdavik.Services._CentralServices.Translator(Central.Instance)["SichereMassnahmen"]);
			if (mm!=null)
			{
				mod.Add(mm);
			}

			if (mmrest!=null)
			{
				mod.Add(mmrest, 0, 0);
			}

			// NES gives a single period and NPS gives exactly the plan years; both add no forecast
			// years.
			int vYears, dauer;
			if (UWertFrame.NES)
			{
				vYears=0;
				dauer=1;
			}
			else if (UWertFrame.NPS)
			{
				vYears=0;
				dauer=uwd.Planungen.Length;
			}
			else
			{
				// At least 5 forecast years. For example, LaengePhase1=3 and Dauer=5 give 3+5=8,
				// while LaengePhase1=1 and Dauer=2 give 3, which is raised to 5.
				vYears=Math.Max(uwd.Wachstum.LaengePhase1+Math.Max(uwd.UWParameter.Dauer, uwd.Wachstum.LaengePhase1), 5);
				dauer=uwd.Planungen.Length+vYears;
			}

			PropertyTemplate tem=(PropertyTemplate)setup.PrepareTemplate.TemporaryTemplate;

			if (doc.Member.ContainsKey(KS.Kredite.ID))
			{
				InstrumentBuendelManager mang=new InstrumentBuendelManager();

				StringBuilder sb=new StringBuilder();
				InstrumentenBuendel b=mang.NichtLeereNichtDoppelteBuendel(doc, 6, sb);
				// Any messages collected while selecting the bundles are shown to the user before
				// the simulation continues.
				if (sb.ToString()!="")
				{
					MessageBox.Show(sb.ToString());
				}
				setup.Context["Derivate"]=b;

				// With UAE the outer loop runs twice, so every mix appears twice. CreateEffects
				// and CreateResults treat the first half of MaxAlternatives differently from the
				// second.
				for (int e=0; e<(UWertFrame.UAE ? 2 : 1); e++)
					{
					for (int j=0; j<b.MixCount; j++)
					{
						// A new sequence is built from the plans for every mix before SetMix and
						// Apply act on it.
						JASequenceAlternativeManager seq=new JASequenceAlternativeManager("SimCopy", uwd.Planungen, tem);
						mod.SetMix(b[j].ExternalIndex);
						mod.Apply(seq.Sequence);

						IEnumerable<Jahresabschluss> vor=CreateSequence(uwd.Wachstum, uwd.UWParameter, seq, tem, dauer, vYears);

						setup.AddAlternative(dauer, new JANewSequence(setup.PrevPeriods, vor).Sequence2);
					}
				}
				return;
			}

			// Number of affiliates, stored in the context by CreateSetup.
			int affil=(int)setup.Context["Affiliates"];
			JASequence[] sups=new JASequence[affil];
			UWDocument[] uwdocs=new UWDocument[affil];

			// The horizon is set by the longest plan among the holding and all affiliates. For
			// example, plans of 3, 2 and 4 years with vYears=5 give dauer=9.
			int maxplan=uwd.Planungen.Length;

			for (int i=0; i<affil; i++)
			{
				IDocument ldoc=(IDocument)setup.Context["doc"+i.ToString()];
				uwdocs[i]=new UWDocument(ldoc);
				maxplan=Math.Max(maxplan, uwdocs[i].Planungen.Length);
			}

			dauer=maxplan+vYears;

			ProviderTemplate ists=Evdavik.Services._GlobalTemplates.GlobalTemplates(Central.Instance).istreadonlytemplate;

			for (int i=0; i<affil; i++)
			{
				sups[i]=new JAROSequenceAlternativeManager("simulation", uwdocs[i].Jahresabschluesse, ists).Sequence;

				JASequenceAlternativeManager seq=new JASequenceAlternativeManager("SimCopy", uwdocs[i].Planungen, tem);

				// Each affiliate is advanced by dauer minus its own plan length, so all reach the
				// same horizon. In the example above, the 2-year affiliate is advanced 7 years and
				// the 4-year one 5 years.
				IEnumerable<Jahresabschluss> vor=CreateSequence(uwdocs[i].Wachstum, uwdocs[i].UWParameter, seq, tem, dauer, dauer-uwdocs[i].Planungen.Length);

				// Alternative i is affiliate i, with its actuals as previous periods.
				setup.AddAlternative(dauer, new JANewSequence(sups[i], vor).Sequence2.AsArray1(), sups[i].AsArray1());
			}

			ProviderTemplate konsoltem=Evdavik.Services._GlobalTemplates.GlobalTemplates(Central.Instance)["Holdingist"];
			JASequence cons=new JAROSequenceAlternativeManager("simulation",  uwd.Jahresabschluesse, konsoltem).Sequence;
			// All actuals are cut to the shortest length by dropping the oldest years, so index i
			// refers to the same year everywhere. For example, lengths 5 and 3 with a consolidated
			// length of 4 give minlen=3: the first sequence drops 2 entries and the consolidated
			// one drops 1.
			int minlen=sups.Min(x => x.Length);
			minlen=Math.Min(minlen, cons.Length);
			for (int i=0;i<affil; i++)
			{
				if (sups[i].Length>minlen)
				{
					sups[i]=new JASequence(sups[i].Skip(sups[i].Length-minlen));
				}
			}
			if (cons.Length>minlen)
			{
				cons=new JASequence(cons.Skip(cons.Length-minlen));
			}

			HoldingData hd=(HoldingData)doc["VC.Holding"];

			if (affil>0)
			{
				// Each consolidated year is reset from the first affiliate's year times its
				// multiplier, and then the other affiliates are added with their own multipliers.
				IAddFactorizedFrom[] iaff=cons.Cast<IAddFactorizedFrom>().ToArray();
				for (int i=0;i<iaff.Length;i++)
				{
					iaff[i].InitialSum(sups[0][i], hd.affiliates[0].Multiplier);
					for (int j=1; j<affil; j++)
					{
						iaff[i].Add(sups[j][i], hd.affiliates[j].Multiplier);
					}
				}
			}

			// The summed sequence is wrapped again with the read-only actuals template.
			cons=new JAROSequenceAlternativeManager("simulation", cons, ists).Sequence;

			// The consolidated alternative has no plan periods of its own and sits at index affil,
			// after all affiliates.
			setup.AddAlternative(dauer, new Evdavik.Properties.PropertyProvider[0], cons.AsArray1());
		}

		public override void CreateEffects(Evdavik.Sim.SimSetup setup, AlternativePeriod ini)
		{
			// Alternatives below the affiliate count are single companies; the remaining index is
			// the holding.
			int affil=setup.Context[Hld.Affiliates];
			if (ini.Alternative<affil)
			{
				// the fluctuation impact effect the plan fluctuations add to (as in UWertFrame)
				setup.Component["Fluctuation"].CreateEffects(setup, ini);

				// Plan periods get the AC and risk-factor effects; later periods get CopyVorjahr
				// instead.
				if (ini.Period<ini.Parent.OrgPeriods)
				{
					if (setup.Component.Contains("AC"))
					{
						setup.Component["AC"].CreateEffects(setup, ini);
					}

					if (Gouvernour.Template.HasMember(RF.RFI.Name))
					{
						setup.Component["Risikofaktoren"].CreateEffects(setup, ini);
					}
				}
				else
				{
					setup.Component["CopyVorjahr"].CreateEffects(setup, ini);
				}

				setup.Component["Schwankungen"].CreateEffects(setup, ini);

				setup.Component["SelfMultiply"].CreateEffects(setup, ini);

				setup.Component["RisikoSimulator"].CreateEffects(setup, ini);

				// Under UAE, only the first half of the alternatives gets end value, rating,
				// liquidity and abort effects.
				if (!UWertFrame.UAE||ini.Alternative<setup.MaxAlternatives/2)
				{
					setup.Component["Endwert"].CreateEffects(setup, ini);
				}

				setup.Component["Risikoprofil"].CreateEffects(setup, ini);

				if (!UWertFrame.UAE||ini.Alternative<setup.MaxAlternatives/2)
				{
					setup.Component["FRResults"].CreateEffects(setup, ini);
				}

				setup.Component["Cockpit"].CreateEffects(setup, ini);

				setup.Component["AllResults"].CreateEffects(setup, ini);

				setup.Component["Conditions"].CreateEffects(setup, ini);

				if (setup.Component.Contains("CustomCondition"))
				{
					setup.Component["CustomCondition"].CreateEffects(setup, ini);
				}

				setup.Component["UW"].CreateEffects(setup, ini);

				if (!UWertFrame.UAE||ini.Alternative<setup.MaxAlternatives/2)
				{
					setup.Component["LResult"].CreateEffects(setup, ini);
				}

				setup.Component["Normalizer"].CreateEffects(setup, ini);

				if (setup.Component.Contains("Kredite"))
				{
					setup.Component["Kredite"].CreateEffects(setup, ini);

					// Alternative 0 gets the credit effects but not the derivative or
					// currency-hedging effects.
					if (ini.Alternative>0)
					{
						setup.Component["Derivate"].CreateEffects(setup, ini);
						setup.Component["Waehrungsabsicherung"].CreateEffects(setup, ini);
					}
				}

				if (!UWertFrame.UAE||ini.Alternative<setup.MaxAlternatives/2)
				{
					setup.Component["Abort"].CreateEffects(setup, ini);
				}

				setup.Component["IZ"].CreateEffects(setup, ini);
			}
			else
			{
				// The holding alternative only aggregates the affiliates and collects all results.
				setup.Component["AddAffiliate"].CreateEffects(setup, ini);

				setup.Component["AllResults"].CreateEffects(setup, ini);
			}
		}

		public override bool CreateResults(Evdavik.Sim.SimulationContext context, AlternativePeriod ini)
		{
			SimSetup setup=context.Get<SimSetup>(Ctx.Setup);
			int affil=context[Hld.Affiliates];
			// The consolidated alternative gets only the base results.
			if (ini.Alternative==affil)
			{
				return CreateHoldingResults(context, ini);
			}

			// Under UAE, base results are requested only for the first half of the alternatives; a
			// false from the base aborts result creation.
			if (!UWertFrame.UAE||ini.Alternative<setup.MaxAlternatives/2)
			{
				if (!base.CreateResults(context, ini))
				{
					return false;
				}
			}

			UWDocument doc=new UWDocument(context.Get<IDocument>(Ctx.Document));

			ini.ResultInitializer.AddResult(new ResultRequest("GKR_ROCE", ini) { Field= { MitMittelwert=true}});
			ini.ResultInitializer.AddResult(new ResultRequest("Gewinnvortrag", ini) { Field= { MitMittelwert=true}});
			ini.ResultInitializer.AddResult(new ResultRequest("EigenkapitalrenditeNachSteuern", ini) { Field= { MitMittelwert=true}});

			// RMSplitted also asks for a distribution and is fed by a DummySource.
			ini.ResultInitializer.AddResult(new ResultRequest("RMSplitted", ini) { Field={ MitMittelwert=true, MitVerteilung=true}, Source=new DummySource()});

			return true;
		}

		protected bool CreateHoldingResults(Evdavik.Sim.SimulationContext context, AlternativePeriod ini)
		{
			return base.CreateResults(context, ini);
		}

		/// <summary>
		/// Builds the setup. The affiliate documents must be in the context before
		/// CreateAlternativen, and all components must be added before CreateComponents.
		/// </summary>
		public override SimSetup CreateSetup(IDocument doc, SimSettings opt)
		{
			RDoc rdoc=new RDoc(doc);

			SimSetup setup=base.CreateSetup(opt);
			// the simulated statements use the simulation template of the JA configuration
			var sim=Evdavik.Services._GlobalTemplates.GlobalTemplates(Central.Instance).simtemplate;
			setup.SetTemplate(sim, sim);
			CheckPeriods(doc);

			setup.PrevPeriods=null;
			setup.Context.Set<IRDoc>(Ctx.RDoc, rdoc);
			setup.Context.Set<IDocument>(Ctx.Document, doc);
			setup.Context.Set<KreditDoc>(KS.KreditDoc, new KreditDoc(doc));

			setup.Context.Set<FluctuationSet>(Ftx.Planungsunsicherheiten, EinjahresFrame.CreateSchwankungsSet("PU"));

			setup.AddComponent(new CustomFormulaComponent());

			if (doc.Member.ContainsKey(Custom.Probability.ID))
			{
				setup.AddComponent(new CustomProbabilityComponent(doc.Get<CustomProbabilities>(Custom.Probability)) { name="CustomProbability" });
			}

			HoldingData hd=(HoldingData)doc["VC.Holding"];
			IDocument[] docs=hd.Load();
			// Throws an exception asking the user to add affiliates first, so the later steps
			// always have at least one affiliate.
			if (docs.Length==0)
			{
				throw new Exception("Bitte fügen Sie zuerst Töchter hinzu.");
			}

			for (int i=0; i<docs.Length; i++)
			{
				setup.Context["doc"+i.ToString()]=docs[i];
			}

			setup.Context[Hld.Affiliates]=docs.Length;

			// The holding document uses index docs.Length, which is the same index as the
			// consolidated alternative; OrgPeriodsToSimPeriods looks it up by alternative number.
			setup.Context["doc"+docs.Length.ToString()]=doc;

			CreateAlternativen(doc, docs.Length+1, setup);

			// Throws if the number of loaded documents differs from the number of affiliate
			// entries.
			if (docs.Length!=hd.affiliates.Count)
			{
				throw new InvalidOperationException();
			}

			// The multipliers are passed in affiliate order, matching alternative indices
			// 0..affil-1.
			setup.AddComponent(new AddAffiliateComponent(hd.affiliates.Select(x => x.Multiplier).ToArray()) { name="AddAffiliate"});

			// Planschwankungen, RiskSimulation, Normalizer

			setup.AddComponent(new FluctuationComponent() { name="Fluctuation" });

			setup.AddComponent(new PlanschwankungenComponent(true) { name="Schwankungen" });

			if (Gouvernour.Template.HasMember(RF.RFI.Name))
			{
				setup.AddComponent(new RFComponent(setup.MaxPeriods) { name="Risikofaktoren" });
			}

			if (Gouvernour.Template.HasMember(Custom.Trigger.Name))
			{
				setup.AddComponent(new TriggerComponent() { name="Trigger"});
			}

			setup.AddComponent(new WachstumComponent() { name="Wachstum" } );

			setup.AddComponent(new RisikoSimulatorComponent() { name="RisikoSimulator" } );

			setup.AddComponent(new OneForAllComponent(new EffectSelfMultiply()) { name="SelfMultiply" });

			setup.AddComponent(new OneForAllComponent(new EffectSachanlagen()) { name="Sachanlagen" });

			setup.AddComponent(new ACComponent() { name="AC" });

			setup.AddComponent(new RFConditionComponent() { name="Conditions" });

			setup.AddComponent(new LiquiditaetResultsComponent() { name="LResult" });

			setup.AddComponent(new EndwertComponent() { name="Endwert" });

			setup.AddComponent(new UWComponent(this) { name="UW" });

			setup.AddComponent(new CockpitResultsComponent() { name="Cockpit" });

			setup.AddComponent(new RisikoprofilComponent() { name="Risikoprofil" });

			setup.AddComponent(new FinanzratingResultsComponent() { name="FRResults" });

			setup.AddComponent(new AllResultsComponent() { name="AllResults" });

			// Normalizer choice: the switch comes first, then credit data selects the credit-aware
			// normalizer, and otherwise the plain one is used.
			if (nonormalization)
			{
				setup.AddComponent(new OneForAllComponent(new NoNormalizer()) { name="Normalizer" });
			}
			else if (doc.Member.ContainsKey(KS.Kredite.ID))
			{
				setup.AddComponent(new UWertKreditNormalizerComponent() { name="Normalizer" });
			}
			else
			{
				setup.AddComponent(new UwertNormalizerComponent() { name="Normalizer" });
			}

			setup.AddComponent(new IZComponent() { name="IZ" });
			setup.AddComponent(new HoldingAbortComponent() { name="Abort" });

			setup.CreateComponents();

			return setup;
		}

		protected override SimBase2 CreateSimulator(SimSetup setup)
		{
			// The two handlers run on the simulator's BeforeInit and BeforeCompile events.
			UWertSplitted simb=new UWertSplitted(setup, this);
			simb.BeforeInit+=BeforeInit;
			simb.BeforeCompile+=OnBeforeCompile;
			return simb;
		}

		private void OnBeforeCompile(SimBase sender, Evdavik.Sim.Effect.Initializer ini)
		{
			SimBase2 sim=(SimBase2)sender;

			// The curator's first class uses the simulation template from the initializer.
			HoldingCurator curator=new HoldingCurator(ini.destiny, Evdavik.Services._RFExtensionMember.RFCode(sender.Context));
			curator.classes.First().template=ini.SimTemplate;

			Authorities auth=new Authorities();
			List<IAuthority> alla=new List<IAuthority>();

			// The authorities are every entry of every alternative, affiliates and holding alike.
			foreach (Alternative alt in sim.Alternative)
			{
				alla.AddRange(alt);
			}
			auth.authorities=alla;

			// The parameters and prior year come from the last previous period of alternative 0,
			// the first affiliate.
			Jahresabschluss ja=(Jahresabschluss)(sim.Alternative[0].prevperiods.Last());
			auth.Parameter=ja.JAManager.param;
			auth.Vorjahr=ja;

			curator.Authorities=auth;

			sim.Curator=curator;
		}

		/// <summary>
		/// Fills every row of w.simperiods with the periods for one alternative, using a parameter
		/// object copied from that alternative's document.
		/// </summary>
		public override void OrgPeriodsToSimPeriods(Alternative w, Evdavik.Properties.ProviderTemplate t, SimulationContext context)
		{
			JAParameter param=((IDocument)context["doc"+w.nr.ToString()]).JAParameter();
			if (!(t is Evdavik.Compiler.CompiledTemplate))
			{
				throw new InvalidOperationException();
			}

			// Looks up the generated parameter type by name in the assembly of the compiled
			// template's providers and throws if it cannot be created.
			object jap=t.CreateProvider(false).GetType().Assembly.CreateInstance("Evdavik.Generated.Optimized.JAParam");
			if (jap==null)
			{
				throw new InvalidOperationException("Type JAParam not found in "+t.Name);
			}
			((ICopyFrom)jap).CopyFrom(param);

			for (int k=0; k<w.simperiods.GetLength(0); k++)
			{
				Evdavik.Properties.PropertyProvider[] l=new Evdavik.Properties.PropertyProvider[w.Periods];
				SimSetup setup=context.Get<SimSetup>(Ctx.Setup);

				// Every alternative except the last (the holding) copies its original periods,
				// adds premiums, fills the remaining periods with successors and pins them.
				if (w.nr<setup.MaxAlternatives-1)
				{
					if (w.orgperiods.Length>0)
					{
						new JASequenceAlternativeManager("SimBuf", w.orgperiods.Cast<Jahresabschluss>(), 0, (Evdavik.Properties.IPropertyProviderCreator)t).Sequence.CopyTo(l, w.orgperiods.Length);
					}

					List<double> praemien=context.Get<List<double>>(RI.CtxPraemien);

					// A non-zero premium for this alternative is added to sonstigeraufwand in
					// every period.
					if (praemien!=null&&praemien.Count>0&&w.nr<praemien.Count)
					{
						for (int prc=0; prc<l.Length; prc++)
						{
							if (praemien[w.nr]!=0)
							{
								l[prc]["sonstigeraufwand"]+=praemien[w.nr];
							}
						}
					}

					// Periods beyond the originals are chained as successors. The first one
					// follows the last previous period when there are no original periods.
					if (w.Periods>w.orgperiods.Length)
					{
						for (int s=w.orgperiods.Length; s<w.Periods; s++)
						{
							if (s==0)
							{
								l[s]=new JASuccessorManager("SumBuf-Nachfolger", (Jahresabschluss)(w.prevperiods.Last()), (Evdavik.Properties.IPropertyProviderCreator)t).Successor;
							}
							else
							{
								l[s]=new JASuccessorManager("SumBuf-Nachfolger", (Jahresabschluss)l[s-1]).Successor;
							}
						}
					}

					for (int s=0; s<w.Periods; s++)
					{
						if (l[s] is Jahresabschluss)
						{
							((Jahresabschluss)l[s]).IsPrevPinned=true;
						}
					}
				}

				// The holding gets MaxPeriods successors of its last previous period. Only the
				// writable double fields marked NoSum are then overwritten.
				if (w.nr==setup.MaxAlternatives-1)
				{
					Jahresabschluss[] nwerb=new JASuccessorManager("Holding", (Jahresabschluss)(w.prevperiods.Last()), (Evdavik.Properties.IPropertyProviderCreator)t, setup.MaxPeriods).Successors;
					l=nwerb;

					IRDoc rdoc=context.Get<IRDoc>(Ctx.RDoc);
					foreach (PropertyValueTemplate pvt in t.SourceTemplate.GetTemplates())
					{
						if (pvt.Writeable&&pvt.DataType==typeof(double)&&pvt.GetAttribute<bool>(AccessorAttributes.NoSumAttribute)&&!AccessorAttributes.Ignore(pvt))
						{
							IPropertyAccessor<double> acres=t.GetTemplate(pvt.Name).GetAccessor<double>();
							for (int pr=0; pr<l.Length; pr++)
							{
								// Within the plan, values come from the plan; after it, the
								// previous period's value is carried forward. For example, with 3
								// plan years and 5 periods, periods 3 and 4 repeat period 2's
								// value.
								if (pr<rdoc.planungen.Length)
								{
									acres.set_Value(l[pr], rdoc.planungen[pr][pvt.Name]);
								}
								else
								{
									acres.set_Value(l[pr], acres.get_Value(l[pr-1]));
								}
							}
						}
					}
				}

				// Every period of every row is linked once to the same parameter object.
				for (int t2=0; t2<l.Length; t2++)
				{
					((IRelation)l[t2]).SetOnce("param", jap);
				}

				w.simperiods[k]=l;
			}
		}
	}
}
