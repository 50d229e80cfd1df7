using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Aggr
{
    /// <summary>A bundle of instruments (insurances, measures, credits) that makes one alternative.</summary>
    public class InstrumentenBuendel : IEnumerable<InstrumentenBuendel.Mix>
    {
        /// <summary>An instrument and the inventory (or credit) it belongs to.</summary>
        public class MixMember
        {
            public MixMember(object group, object member) { this.group = group; this.member = member; }
            public readonly object group;
            public object member { get; private set; }
            /// <summary>Puts the simulation form of the instrument (e.g. a derivative effect) in its place.</summary>
            public void Replace(object simulationMember) => member = simulationMember;
        }

        /// <summary>The instruments chosen for one alternative.</summary>
        public class Mix
        {
            public Mix() { }
            public Mix(int index) { this.index = index; }

            /// <summary>Index of the alternative the mix was built for.</summary>
            public readonly int index;
            /// <summary>The index as seen from outside the bundle (mix flag / alternative; 042 HoldingFrame).</summary>
            public int ExternalIndex => index;
            public List<object> Instrumente { get; } = new List<object>();
            public List<MixMember> Member { get; } = new List<MixMember>();
            public int Length => Member.Count;
            public bool IsEmpty => Member.Count == 0;
            public MixMember this[int i] => Member[i];
            public void Add(object inventar, object instrument) { Instrumente.Add(instrument); Member.Add(new MixMember(inventar, instrument)); }
            public bool SameMembers(Mix other) => other.Length == Length && Member.Select(m => m.member).All(m => other.Instrumente.Contains(m));
        }

        private readonly List<Mix> m_mixe = new List<Mix>();
        public void Add(Mix mix) => m_mixe.Add(mix);
        public int MixCount => m_mixe.Count;
        public Mix this[int alternative] => m_mixe[alternative];
        public IEnumerator<Mix> GetEnumerator() => m_mixe.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
