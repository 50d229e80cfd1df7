/*
 * Sets up and drives the Dravonix simulation. CreateSimulator assembles a SimSetup with the Sim
 * template, the previous and plan periods, and a fixed list of named components.
 * OrgPeriodsToSimPeriods builds the simulated periods from copies of the plan periods and adds
 * each active measure's preventive cost both to a total cost field and to the "__AO__" field of
 * the measure's department. CreateEffects requests a result for each catalogue unit selected in
 * DravonixData.ET, and ExtraQuantile counts those same requests. DravonixLoop binds alternative 0
 * and simulates one period per step.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Collections.Generic;
using Evdavik.Infrastructure;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Framework;
using Evdavik.BaseData;
using Evdavik.Aggr;
using Evdavik.Render;
using Evdavik.Properties;
using Evdavik.Compiler;
using Evdavik.ExcImport;
// using Evdavik.Resourcen;
using Evdavik.Sim;
using Evdavik.Distribution;
// using ExcImport;
// using Risikofaktor;
// (Central is a type, not a namespace) using Evdavik.Central;
// using Evdavik.Risiken;
// using TimeSeries;
// using teldarel.jf;
// using Evdavik.Measure;
using norlebex.Risiken;
using norlebex.Risikofaktor;
using Evdavik.Fluctuation;
// using norlebex.Risiken.Reporting;
using norlebex.Assets;
using teldarel.data;

namespace Dravonix
{
    /// <summary>
    /// Simulation frame that adds Dravonix measure costs to the periods and requests results for each
    /// organisational unit.
    /// </summary>
    [Frame("Dravonix", "Dravonix-Simulation")]
	class DravonixFrame : AggregationFrame
    {
		public override SimBase2 CreateSimulator(IDocument doc, SimSettings opt)
		{
			RDoc re = new RDoc(doc);
			SimOptions.CurrentInstance.NumThreads = 0;
			var setup = CreateSetup(opt);
			// the simulated periods follow the Sim template (with the catalogue's "__AO__" fields); the plan uncertainties feed "Fluctuation"
			setup.SetTemplate(GlobalTemplates.Templates.simtemplate, GlobalTemplates.Templates.simtemplate);
			setup.Context.Set(Ftx.Planungsunsicherheiten, EinjahresFrame.CreateSchwankungsSet("PU"));
			CheckPeriods(doc);

            // Previous periods come from the document's annual statements, read through the
            // read-only template. CreateAlternativen reads them from setup.PrevPeriods, so this
            // assignment must come first.
            setup.PrevPeriods = new JAROSequenceAlternativeManager("simulation", re.Jahresabschluesse.ItemArray, GlobalTemplates.Templates.istreadonlytemplate)
				.Sequence.AsArray1();
			setup.Context.Set(Ctx.RDoc, (IRDoc) re);
			setup.Context.Set(Ctx.Document, re.doc);


            DravonixData iod = doc["NORLEBEX.DravonixData"] as DravonixData;
            // At most 10 years are simulated, and fewer when the document has fewer plans; for
            // example, 4 plans give 4 years.
            CreateAlternativen(doc, Math.Min(10, re.planungen.Length), setup);

            setup.AddComponent(new FluctuationComponent() { name = "Fluctuation" });
            setup.AddComponent(new RFComponent(setup.MaxPeriods) { name = "RF" });
		    // The risk component turns inventory risks into simulation risks through
		    // DravonixRiskConverter, which receives the document's DravonixData.
		    setup.AddComponent(new RisikoSimulatorComponent(false, new DravonixRiskConverter(iod, false)) { name = "RisikoSimulator" });
			setup.AddComponent(new GeldmarktzinsComponent() { name = "Geldmarktzins" });
		    setup.AddComponent(new InvComponent { name = "Vermoegen" });
		    setup.AddComponent(new FMRComponent { name = "Finanzmarktrisiko" });
		    setup.AddComponent(new BNUComponent { name = "Banknotenumlauf" });

			setup.AddComponent(new AllResultsComponent { name = "AllResults" });

			// CreateComponents runs after all AddComponent calls, and CreateEffects later looks
			// the components up by the names given here.
			setup.CreateComponents();
			return CreateSimulator(setup);
		}

        protected override SimBase2 CreateSimulator(SimSetup setup)
        {
            return new SimBase2(setup);
        }

        /// <summary>
        /// Hier werden alternativen der simulation hinzugefügt.
        /// </summary>
        /// <remarks>Die Sequenz als Kopie der PlanJahresabschlüsse anfügen</remarks>
        public override void CreateAlternativen(IDocument doc, int years, SimSetup setup)
        {

            JASequenceAlternativeManager jaman = new JASequenceAlternativeManager("SimCopy",
                    ((IReadonlyDoc)doc).Get<Jahresabschluesse>(JA.PLANJAHRESABSCHLUESSE).ItemArray,
                    0, null);
            // The plan copy is combined with setup.PrevPeriods before it is added as an
            // alternative for the given number of years.
            JANewSequence jaman2 = new JANewSequence(setup.PrevPeriods, jaman.Sequence);
            JASequenceExtension.AddAlternative(setup, years, jaman2.Sequence2);
        }

        public override void OrgPeriodsToSimPeriods(Alternative alternative, ProviderTemplate template, SimulationContext context)
        {
            // Each row of simperiods gets its own fresh copies of the org periods, so cost
            // additions do not accumulate across rows.
            for (int i = 0; i < alternative.simperiods.GetLength(0); i++)
            {
                Jahresabschluss[] orgCopy = new Jahresabschluss[alternative.orgperiods.Length];
                JASequence orgSequence = new JASequenceAlternativeManager("SimBuf",
                    alternative.orgperiods.Cast<Jahresabschluss>(), 0, null).Sequence;
                orgSequence.CopyTo(orgCopy, alternative.orgperiods.Length);

                Risikoinventar inventar = ((IReadonlyDoc)context.Get<IDocument>(Ctx.Document)).Get<Risikoinventar>(RI.Risikoinventar);
                if (inventar != null)
                {
                    foreach (Risiko risk in inventar.Risiken)
                    {
                        // Risks marked DoNotUse, risks without a measure, disabled measures and
                        // measures with zero preventive cost are skipped. The second loop repeats
                        // the same filter, so both cost fields receive the same set of measures.
                        if (risk.DravonixMassnahme == null || risk.DoNotUse || !risk.DravonixMassnahme.enabled || risk.DravonixMassnahme.praeventiveKosten == 0.0)
                            continue;
                        foreach (Jahresabschluss ja in orgCopy)
                            ((PropertyProvider)ja)["KostenORIONIIMassnahmenPraev"] += risk.DravonixMassnahme.praeventiveKosten;
                    }
                }

                PropertyProvider[] periods = new PropertyProvider[alternative.Periods];
                new JASequenceAlternativeManager("SimBuf", orgCopy, 0, template as PropertyTemplate)
                    .Sequence.CopyTo(periods, periods.Length);
                // Periods beyond the org years are chained successors, each built from the period
                // just before it.
                for (int p = alternative.orgperiods.Length; p < alternative.Periods; p++)
                {
                    periods[p] = new JASuccessorManager("SumBuf-Nachfolger", periods[p - 1] as Jahresabschluss, null, 1).Successor;
                }

                foreach (PropertyProvider period in periods)
                {
                    Jahresabschluss ja = period as Jahresabschluss;
                    if (ja != null)
                        ja.IsPrevPinned = true;
                }

                if (inventar != null)
                {
                    foreach (Risiko risk in inventar.Risiken)
                    {
                        if (risk.DravonixMassnahme == null || risk.DoNotUse || !risk.DravonixMassnahme.enabled || risk.DravonixMassnahme.praeventiveKosten == 0.0)
                            continue;
                        // Only the org-year periods get the department addition; the successor
                        // periods were already built above and are not updated.
                        for (int p = 0; p < orgCopy.Length; p++)
                        {
                            // The department name selects the field "__AO__" plus that name on the
                            // period's type; a department without such a field stops the run with
                            // an exception.
                            FieldInfo field = periods[p].GetType().GetField("__AO__" + risk.DravonixAbteilung);
                            if (field == null)
                                throw new InvalidOperationException();
                            // The field is read as a double, so unboxing fails if the field has
                            // another type.
                            double current = (double)field.GetValue(periods[p]);
                            field.SetValue(periods[p], current + risk.DravonixMassnahme.praeventiveKosten);
                        }
                    }
                }

                alternative.simperiods[i] = periods;
            }
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            DravonixData od = setup.Context.Get<IDocument>(Ctx.Document)["NORLEBEX.DravonixData"] as DravonixData;
            var k = DravonixExtension.Katalog;
            ResultInitializer ri = ini.ResultInitializer;
            
            // Request("") yields the bare "__AO__" field as the overall result.
            if ((od.ET & ErgebnisType.Gesamt) != 0) ri.AddResult(Request("", ini));
            // Walks the catalogue's Ressort → Hauptabteilung → Abteilung tree, with each ET flag
            // enabling one level. For example, ET = Gesamt | Ressorts with 2 Ressorts gives 3
            // requests.
            foreach (Ressort r in k.Ressorts)
            {
                if ((od.ET & ErgebnisType.Ressorts) != 0) ri.AddResult(Request(r.name, ini));
                foreach (HA h in r.Hauptabteilungen)
                {
                    if ((od.ET & ErgebnisType.Hauptabteilungen) != 0) ri.AddResult(Request(h.name, ini));
                    foreach (Abteilung abt in h.Abteilungen)
                        if ((od.ET & ErgebnisType.Abteilungen) != 0) ri.AddResult(Request(abt.name, ini));
                }
            }
            
            setup.Component["Fluctuation"].CreateEffects(setup, ini);
            setup.Component["RF"].CreateEffects(setup, ini);
            setup.Component["Vermoegen"].CreateEffects(setup, ini);
            setup.Component["RisikoSimulator"].CreateEffects(setup, ini);
            setup.Component["Finanzmarktrisiko"].CreateEffects(setup, ini);
            setup.Component["Banknotenumlauf"].CreateEffects(setup, ini);
            setup.Component["Geldmarktzins"].CreateEffects(setup, ini);
            
            // The LockEffect is added after the model components and before AllResults creates its
            // effects.
            ini.AddEffect(new LockEffect());
            setup.Component["AllResults"].CreateEffects(setup, ini);
        }

        public override int ExtraQuantile(IDocument doc, QuantilManager qm)
        {
            int extra = 0;

            DravonixData od = doc["NORLEBEX.DravonixData"] as DravonixData;
            TalneTroKatalog k = DravonixExtension.Katalog;

            // This follows the same walk and flags as CreateEffects, so the count equals the
            // number of result requests added there.
            if ((od.ET & ErgebnisType.Gesamt) != 0) extra++;

            foreach (Ressort r in k.Ressorts)
            {
                if ((od.ET & ErgebnisType.Ressorts) != 0) extra++;
                foreach (HA h in r.Hauptabteilungen)
                {
                    if ((od.ET & ErgebnisType.Hauptabteilungen) != 0) extra++;
                    // The lambda ignores the department, so it adds the full count of Abteilungen
                    // when the flag is set and 0 otherwise.
                    extra += h.Abteilungen.Count(abt => (od.ET & ErgebnisType.Abteilungen) != 0);
                }
            }
            return extra;
        }
        protected Evdavik.Sim.ResultRequest Request(string name, Evdavik.Sim.ICompetence competence)
        {
            // Requests the mean, quantiles and distribution of the "__AO__" field for the named
            // unit.
            return new Evdavik.Sim.ResultRequest("__AO__" + name, competence)
            {
                Field =
                {
                    MitMittelwert = true,
                    MitQuantilen = true,
                    MitVerteilung = true
                }
            };
        }
        protected override bool ReverseQuantilNiveau(SimPrepareTemplate template, Evdavik.Properties.IPosition member)
        {
            // Department result fields keep their quantile level unreversed, while other members
            // follow the base rule.
            if (member.Name.StartsWith("__AO__")) return false;
            return base.ReverseQuantilNiveau(template, member);
        }
    }


    public class DravonixBase : SimBase2
    {
        public DravonixBase(SimSetup setup) : base(setup)
        {}
        public override ThreadLoop CreateLoop(int threadnr, ActionParameter ap, ThreadTemplate templ)
        {
            return new DravonixLoop(threadnr, ap, templ);
        }
    }

    public class DravonixLoop : ThreadLoop
    {
        public DravonixLoop(int thread, ActionParameter param, ThreadTemplate template) : base(thread, param, template)
        {}
        public override void Initialize(ActionParameter ini)
        {
            base.Initialize(ini);

            // Only alternative 0 is bound to the parameters.
            param.SetAlternative(0, alt[0]);

        }

        public override void Simulate()
        {
            PeriodInit();
            // Each simulate step initializes and then runs a single period.
            SimulatePeriod();
        }
    }
}
