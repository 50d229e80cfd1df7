using System.Collections.Generic;
using System.Linq;
using Evdavik.Destiny;
using Evdavik.DropZone;
using Evdavik.Properties;
using Evdavik.Threading;

namespace Evdavik.Sim
{
    /// <summary>
    /// Analysis job of one result item after the loops: lets the item produce its result with
    /// the result parameter of the analysing thread.
    /// </summary>
    public class ToAnalyze : IJobWithThreadedData<ResultParam>
    {
        public IResultItem Item { get; }

        public ToAnalyze(IResultItem item)
        {
            Item = item;
        }

        public void Run(ResultParam param)
        {
            Item.ProduceResult(param);
        }

        public override string ToString() => "Analyze " + Item.ResultName;
    }

    /// <summary>
    /// The target factory of the simulator; kept in the simulation context (CtxTargetFactory) so
    /// that a later run reuses it.
    /// </summary>
    public class BlobTargetFactory : TargetFactory
    {
        public BlobTargetFactory(IFinalRequestedNiveaus niveaus, int loops, SimOptions options)
            : base(niveaus, loops, options)
        {
        }
    }

    /// <summary>
    /// Value of the dispenser of the same name in the current period's poll.
    /// </summary>
    public class DestinySource : IValueSource<double>
    {
        private Int<Dispenser> m_index;

        public DestinySource(string name)
        {
            Name = name;
        }

        public string Name { get; }

        public void Initialize(ActionParameter param)
        {
            m_index = param.destiny.Find(Name);
        }

        public double GetValue(ActionParameter param) => param.RandomSample[m_index];

        /// <summary>Reads no position of the providers.</summary>
        public void Claim(EffectedPositions ep)
        {
        }

        public IValueSource<double> Clone() => new DestinySource(Name);
    }

    /// <summary>
    /// Pushes the value of every condition source of a regular loop to its condition target and its period slot.
    /// </summary>
    internal class ConditionCountRegular : IAction
    {
        private readonly IResultSourceAndTarget<bool>[] m_conditions;
        private readonly ICompetence m_competence;
        private (IValueSource<bool> source, DropVector.CPusher pusher, IPropertyAccessor<bool> slot)[] m_push;

        public ConditionCountRegular(IEnumerable<IResultSourceAndTarget<bool>> conditions, ICompetence competence)
        {
            m_conditions = conditions.ToArray();
            m_competence = competence;
        }

        public ICompetence Competence => m_competence;

        public void Initialize(ActionParameter param)
        {
            var list = new List<(IValueSource<bool>, DropVector.CPusher, IPropertyAccessor<bool>)>();
            foreach (var c in m_conditions)
            {
                c.Source.Initialize(param);
                // the condition's slot of the period ("_Condition_" + name), which combined conditions (OrCondition) read
                list.Add((c.Source, param.DropVector.Condition(c.Target), param.SimTemplate.AccessorOf<bool>("_Condition_" + c.Source.Name)));
            }
            m_push = list.ToArray();
        }

        public void Action(ActionParameter param)
        {
            for (int i = 0; i < m_push.Length; i++)
            {
                bool value = m_push[i].source.GetValue(param);
                if (m_push[i].slot != null) m_push[i].slot[param.simperiod] = value;
                m_push[i].pusher?.SetRegular(value);
            }
        }
    }

    /// <summary>
    /// Marks the condition targets of an aborted (or bankrupt) loop as aborted.
    /// </summary>
    internal class ConditionCountAborted : IAction
    {
        private readonly IResultName[] m_targets;
        private readonly ICompetence m_competence;
        private DropVector.CPusher[] m_push;

        public ConditionCountAborted(IEnumerable<IResultName> targets, ICompetence competence)
        {
            m_targets = targets.ToArray();
            m_competence = competence;
        }

        public ICompetence Competence => m_competence;

        public void Initialize(ActionParameter param)
        {
            m_push = m_targets.Select(t => param.DropVector.Condition(t)).Where(p => p != null).ToArray();
        }

        public void Action(ActionParameter param)
        {
            for (int i = 0; i < m_push.Length; i++)
                m_push[i].SetAborted();
        }
    }
}
