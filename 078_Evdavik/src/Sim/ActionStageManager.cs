/*
 * Defines the stage identifiers and a registry of the stages that actions can run in, kept in
 * order. The registry starts with the regular stage and accepts further stages through Register
 * until Close is called. It answers membership from a set of stage indices that it keeps alongside
 * the list.
 */
using System.Collections.Generic;

namespace Evdavik.Sim
{
    public class Stage
    {
    }

    public static class StageID
    {
        public static readonly IDType<Stage> regular = "regular";
        public static readonly IDType<Stage> aborted = "aborted";
        public static readonly IDType<Stage> bankrupt= "bankrupt";
    }

    public class ActionStageManager : IReadonlyStageManager
    {
        public bool Locked { get; private set; }

        readonly HashSet<int> istages = new HashSet<int>();
        /// <summary>
        /// The list keeps registration order, repeats included, and is what Stages exposes; istages
        /// holds the same indices so HasStage is a set lookup.
        /// </summary>
        readonly List<IDType<Stage>> stages = new List<IDType<Stage>>();

        public ActionStageManager()
        {
            stages.Add(StageID.regular);
            istages.Add(StageID.regular.Index);
            Locked = false;
        }

        public int StageCount => stages.Count;

        public void Register(IDType<Stage> stage)
        {
            // Once Close has run, every further registration throws, and nothing unlocks the
            // manager again.
            if (Locked) throw new System.InvalidOperationException("ActionStageManager Locked, cannot Add new keyword");
            stages.Add(stage);
            istages.Add(stage.Index);
        }

        public void Close()
        {
            Locked = true;
        }

        /// <summary>
        /// Only the index set is queried; the constructor and Register add each stage's index to it.
        /// </summary>
        public bool HasStage(IDType<Stage> key) => istages.Contains(key.Index);

        public IReadOnlyCollection<IDType<Stage>> Stages => stages;
    }
}
