/*
 * Registers the solvency conditions for one simulated period and alternative: illiquidity (based
 * on the credit document's overdraft parameters), over-indebtedness, and an insolvency condition
 * that ORs the two. Each condition is registered on the period's condition initializer with an
 * abort-aware target and a conditional target named after the condition plus "2". The condition
 * whose name matches the abort parameter gets a fully buffered target instead. From period 1
 * onward, that same condition also feeds the "PD2" result. Finally, the illiquidity source is
 * requested as the "MFreieLiquiditaet" result.
 */
using Evdavik.Aggr;
using Evdavik.DropZone;
using Evdavik.Framework;
using Evdavik.Sim;
namespace norlebex.Sanierung
{
    public class SaniConditionComponent : SimComponent
    {
        #region SimComponent Members
        public override void CreateComponent(SimSetup setup)
        {
            ACParam ac=setup.Context.Get<Evdavik.Documents.IDocument>(Evdavik.Aggr.Ctx.Document).Get<Evdavik.Aggr.ACParam>(Evdavik.Aggr.SimResult.AC);
            bool check = ac.IsAbortEmpty;
        }
        /// <summary>
        /// abortCondition is set by reference whenever a source's name equals the abort parameter's
        /// condition name. Callers start it at null, so it stays null if nothing matches.
        /// </summary>
        protected void AddCondition(AlternativePeriod ini, IValueSource<bool> source, ACParam ac, ref IValueSource<bool> abortCondition, 
            int loops)
        {
            ini.ConditionInitializer.AddCondition(source);
            IValueTarget<bool> item;
            ResultName abortResult = new ResultName(source.Name, ini.Period, ini.Alternative);

            if (ac.AbortCondition == source.Name)
            {
                item =
                      new ConditionItemFullBufferedTrueAborted(abortResult, loops);
                abortCondition = source;
            }
            else
            {
                item =  new ConditionItemTrueAborted(abortResult, loops);
            }
            ini.ConditionInitializer.AddTarget(source.Name, item);
            ini.ConditionInitializer.AddTarget(source.Name, new RegularConditionConditional(new ResultName(source.Name + "2", ini.Period, ini.Alternative)));
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            ACParam ac=setup.Context.Get<Evdavik.Documents.IDocument>(Evdavik.Aggr.Ctx.Document)?.Get<Evdavik.Aggr.ACParam>(Evdavik.Aggr.SimResult.AC);
            IValueSource<bool> abortCondition = null;

            norlebex.KreditSpiegel.IlliquiditaetDispo illiquiditaet =
                  new norlebex.KreditSpiegel.IlliquiditaetDispo(
                  setup.Context.Get<norlebex.KreditSpiegel.KreditDoc>(norlebex.KreditSpiegel.KS.KreditDoc).Dispoparameter, (ini.Normalizer as Evdavik.Aggr.Normalizer).ComputeZinsaufwand as Evdavik.Aggr.IDispoRahmenProvider);
            AddCondition(ini, illiquiditaet, ac, ref abortCondition, setup.Loops);

            Evdavik.Sim.Conditions.UeberschuldungGeneral ueberschuldung =
                  new Evdavik.Sim.Conditions.UeberschuldungGeneral();
            AddCondition(ini, ueberschuldung, ac, ref abortCondition, setup.Loops);


            // Insolvency refers to the two earlier conditions only by name.
            Evdavik.Sim.Conditions.OrCondition insolvenz = new Evdavik.Sim.Conditions.OrCondition("Insolvenz", "Illiquiditaet", "Ueberschuldung");
            AddCondition(ini, insolvenz, ac, ref abortCondition, setup.Loops);


            // Period 0 never gets the PD2 target, and no PD2 target is added if no registered
            // condition matched the abort name.
            if (ini.Period > 0)
            {
                if (abortCondition != null)
                {
                    ini.ConditionInitializer.AddTarget(abortCondition.Name, new RegularConditionConditional(new ResultName("PD2", ini.Period, ini.Alternative)));
                }
            }

            // The illiquidity condition also serves as the source of the free-liquidity result.
            ResultRequest miquiditaet = new ResultRequest("MFreieLiquiditaet", ini);
            miquiditaet.Source = illiquiditaet;
            ini.ResultInitializer.AddResult(miquiditaet);
        }
        #endregion
    }
}
