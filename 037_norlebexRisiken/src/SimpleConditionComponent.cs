/*
 * Registers insolvency conditions and optional quantile results for each alternative period of a
 * simulation. KS holds the document member identifiers used to choose the illiquidity check.
 * CreateEffects adds an illiquidity condition and an over-indebtedness condition, then an OR of
 * both named Insolvenz. It also adds conditional targets that record each condition under a name
 * ending in 2. CreateOptionalResults turns results offered by registered conditions into result
 * requests, but only when a quantile definition carries the same name.
 */
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
// using Evdavik.Aggr.Log;
using Evdavik.DropZone;
using Evdavik.Sim;
using Evdavik.Sim.Conditions;
using Evdavik.Documents;
using Evdavik.Services;

namespace norlebex.Risiken
{
    internal static class KS
    {
        public static readonly IDType<DocMbr> KreditrahmenParameter = "NORLEBEX.Kreditrahmen";
        public static readonly DocMbr<AbstractIllquiditaet> Illiquiditaet = "NORLEBEX.Illiquiditaet";
    }

    public class SimpleConditionComponent : SimComponent
    {
        public override void CreateComponent(SimSetup setup)
        {
        }

        protected virtual IDocument GetDocument(SimSetup setup, AlternativePeriod ini)
        {
            return setup.Context.Get<IDocument>(Ctx.Document);
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            // GetDocument is virtual and is called separately for each step, so an override is
            // asked twice per period.
            CreateEffects(setup, GetDocument(setup, ini), ini, setup.Loops);
            CreateOptionalResults(setup, GetDocument(setup, ini), ini, setup.Loops);
        }

        public static void CreateOptionalResults(SimSetup setup, IDocument doc, AlternativePeriod ini, int loops)
        {
            // Throws NotSupportedException when the frame is not a SimulationFrame, and
            // ArgumentNullException when it has no quantile manager.
            var qm = (setup.AlternativeFrame as SimulationFrame
                      ?? throw new System.NotSupportedException()).QuantilManager(doc) ?? throw new System.ArgumentNullException("no Quantilmanager linked to frame");
            foreach (var oco in ini.ConditionInitializer.Conditions.OfType<IOptionalResultsProvider>())
            {
                foreach (var result in oco.OptionalResults())
                {
                    // Das Ergebnis muss ein Quantildefinitionswert sein, sonst wird es ignoriert
                    if (qm.List.FirstOrDefault(x => x.Name == result.Name) != null)
                    {
                        IValueSource<double> vs = oco.GetResult(result.Name);
                        // Requests simulated values without reversing the level.
                        ResultRequest rr = new ResultRequest(result.Name, ini.Period, ini.Alternative) { Source = vs, Field = { Results = Evdavik.DropZone.ResultType.simulated, ReverseNiveau = false } };

                        ini.ResultInitializer.AddResult(rr);
                    }
                }
            }
        }

        public static void CreateEffects(SimSetup setup, IDocument doc, AlternativePeriod ini, int loops)
        {
            AbstractIllquiditaet illi;
            // When the document contains the credit line parameter member, the stored illiquidity
            // object is used; otherwise a general one is built from the plan's maximum credit
            // line.
            if (doc.Member.ContainsKey(KS.KreditrahmenParameter))
            {
                illi = doc.Get<AbstractIllquiditaet>(KS.Illiquiditaet);
            }
            else
            {
                illi = new IlliquiditaetGeneral(doc.PlanParameter().maxkreditrahmen);
            }
            // Additionality
            ConditionInitializer ci = ini.ConditionInitializer;
            // Result names include period and alternative, so each period gets its own aborting
            // condition over the given loop count.
            var c1 = new ConditionItemTrueAborted(new ResultName("Illiquiditaet", ini.Period, ini.Alternative), loops);
            // [V_Add_Condition_Data] Source:[VS_Ill] Target:[CI_True_Ill] => Check
            ci.AddCondition(illi, c1);

            // Additionality2
            var ueber = new UeberschuldungGeneral();
            var c2 = new ConditionItemTrueAborted(new ResultName("Ueberschuldung", ini.Period, ini.Alternative), loops);
            ci.AddCondition(ueber, c2);


            // [V_Add_Condition_Or] (3-Interface) Condition Or =>._Insolvenz => Check
            var vS3 = new DropVectorOrCondition("Insolvenz", c1.ResultName, c2.ResultName);
            ci.AddCondition(vS3, new ConditionItemTrueAborted(new ResultName("Insolvenz", ini.Period, ini.Alternative), loops) { });

            // [E_Add_Condop_Data]
            ResultName rn = new ResultName("Insolvenz2", ini.Period, ini.Alternative);
            // Targets are bound by condition name, and each one records a conditional result under
            // its own name ending in 2.
            ci.AddTarget(vS3.Name, new RegularConditionConditional(rn));
            rn = new ResultName("Illiquiditaet2", ini.Period, ini.Alternative);
            ci.AddTarget(illi.Name, new RegularConditionConditional(rn));
            rn = new ResultName("Ueberschuldung2", ini.Period, ini.Alternative);
            ci.AddTarget(ueber.Name, new RegularConditionConditional(rn));
        }

    }
}
