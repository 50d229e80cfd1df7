using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Algebra.Optimization.Terms
{
    /// <summary>
    /// Flat list of the signed arguments of a sum (AddTerm) or product (ProductTerm).
    /// </summary>
    public abstract class Term : IEnumerable<FunctionArgument>
    {
        protected readonly List<FunctionArgument> list = new List<FunctionArgument>();

        /// <summary>Classifies every argument as constant, changeless or mercurial.</summary>
        public void Analyze()
        {
            foreach (var item in list)
                item.Analyze();
        }

        /// <summary>Number of arguments that are steady constants.</summary>
        public int SteadyConstant => list.Count(x => x.state == VolatileState.steadyconstant);

        public int Count => list.Count;

        public IEnumerator<FunctionArgument> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }
}
