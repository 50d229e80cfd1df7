/*
 * Holds the registry of optimization callbacks. OptFunction and SemiOptFunction each pair a name
 * with a delegate; the semi form rewrites a FunctionTree and records what it did in a MathAnnex.
 * OptFunctions keeps the tree rewriters in one list and the other callbacks in three lists by
 * phase, and Remove drops a name from all four. OptimizeMath.CheckFunction searches MathFunctions
 * by function name and uses the first match.
 */
#pragma warning disable CA2227 // Collectionseigenschaften als schreibgeschützt festlegen

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using Evdavik.Algebra.Optimization.Terms;

namespace Evdavik.Algebra.Optimization
{
    [DebuggerDisplay("OptFunction {name}")]
    public class OptFunction
    {
        public OptimizeSynonyms2.OptimizeDelegate Optimize;
        [SuppressMessage("Microsoft.Usage", "CA2211:NonConstantFieldsShouldNotBeVisible", Justification = "<Pending>")]
        public string name;
    }
    [DebuggerDisplay("SemiOptFunction {name}")]
    public class SemiOptFunction
    {
        public delegate FunctionTree OptimizeDelegate(FunctionTree ft, MathAnnex comment);
        public OptimizeDelegate Optimize;
        [SuppressMessage("Microsoft.Usage", "CA2211:NonConstantFieldsShouldNotBeVisible", Justification = "<Pending>")]
        public string name;
    }
    /// <summary>
    /// Shared state for one rewrite pass: comments collects rule notes, bModified tells the caller
    /// whether anything changed, and Stack is the scratch stack on which GenericConstant evaluates
    /// constant calls.
    /// </summary>
    public class MathAnnex
    {
        public readonly List<string> comments;
        public bool bModified;
        private OpStack m_stack;
        public OpStack Stack => m_stack;
        public MathAnnex()
        {
            comments = new List<string>();
            bModified = false;
            m_stack = new OpStack();
        }
    }
#pragma warning restore CA2227 // Collectionseigenschaften als schreibgeschützt festlegen
    public class OptFunctions
    {
        private List<SemiOptFunction> m_MathFunctions;
        private List<OptFunction> m_initial;
        private List<OptFunction> m_iterative;
        private List<OptFunction> m_final;
        public OptFunctions()
        {
            m_MathFunctions = new List<SemiOptFunction>();
            m_initial = new List<OptFunction>();
            m_iterative = new List<OptFunction>();
            m_final = new List<OptFunction>();
        }
        /// <summary>
        /// An order value not matched by any case is ignored, and the function is not stored.
        /// </summary>
        public void Add(OptFunction osc, order order)
        {
            switch (order)
            {
                case order.Initial:
                    m_initial.Add(osc);
                    break;
                case order.Iterative:
                    m_iterative.Add(osc);
                    break;
                case order.Final:
                    m_final.Add(osc);
                    break;
            }
        }
        /// <summary>
        /// Duplicates are allowed; CheckFunction uses the first one added under a given name.
        /// </summary>
        public void Add(SemiOptFunction osc)
        {
            m_MathFunctions.Add(osc);
        }

        public void Remove(string name)
        {
            // Null or empty names are ignored; otherwise every entry with exactly that name is
            // removed from all phases.
            if (!String.IsNullOrEmpty(name))
            {
                m_MathFunctions.RemoveAll(f => (f.name == name));
                m_initial.RemoveAll(f => (f.name == name));
                m_iterative.RemoveAll(f => (f.name == name));
                m_final.RemoveAll(f => (f.name == name));
            }
        }
        public IEnumerable<SemiOptFunction> MathFunctions
        {
            get { return m_MathFunctions; }
        }
        public IEnumerable<OptFunction> Initial
        {
            get { return m_initial; }
        }
        public IEnumerable<OptFunction> Iterative
        {
            get { return m_iterative; }
        }
        public IEnumerable<OptFunction> Final
        {
            get { return m_final; }
        }
    }
}
