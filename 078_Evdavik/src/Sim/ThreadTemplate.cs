/*
 * Describes how to build a thread's simulation loop: the period count, the creator that supplies
 * alternatives, periods, parameters and providers, three groups of initialization providers, and
 * the stage manager. CreateLoop builds the parameter, lets the creator build the loop and
 * initializes the loop before returning it, so the result is ready for RunLoop.
 */
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Sim
{
    public class ThreadTemplate
    {
        public readonly IActionProvider[] loopinitaction;
        public readonly IActionProvider[] loopalternativeinitaction;
        public readonly IActionProvider[] periodinitaction;
        public readonly int MaxPeriods;
        /// <summary>
        /// creator class
        /// thread and context independent persistent objects for thread instances
        /// </summary>
        public readonly IThreadCreator creator;
        /// <summary>
        /// The constructor does not set Manager, and ThreadLoop reads its stages while building, so
        /// it must be assigned before CreateLoop.
        /// </summary>
        public IReadonlyStageManager Manager { get; set; }

        public ThreadTemplate(int MaxPeriods, IThreadCreator creator, IActionProvider[] loopinitaction, IActionProvider[] loopalternativeinitaction, IActionProvider[] periodinitaction)
        {
            this.MaxPeriods = MaxPeriods;
            this.creator = creator;
            this.loopinitaction = loopinitaction;
            this.loopalternativeinitaction = loopalternativeinitaction;
            this.periodinitaction = periodinitaction;
        }

        /// <summary>
        /// Lists each initialization provider once, even when it appears in several groups.
        /// </summary>
        public IEnumerable<IActionProvider> Provider => loopinitaction.Concat (loopalternativeinitaction).Concat (periodinitaction).Distinct ();

        /// <summary>
        /// loop independent creation, with context
        /// initialized before any simulation
        /// </summary>
        public ThreadLoop CreateLoop(int thread, Effect.Initializer ini)
        {
            ActionParameter ia = creator.CreateSimParam(thread, ini);
            ThreadLoop res = creator.CreateLoop(thread, ia, this);
            res.Initialize(ia);
            return (res);
        }
    }
}
