/*
 * Script-declared double and int variables that build on the predefined value types but report
 * themselves as not predefined. A NaN initial value stores 0 and marks the variable uninitialized.
 */
using System;
using System.Linq.Expressions;
using Evdavik.Algebra.Formatter;

namespace Evdavik.Algebra.Variables
{
    public class ScriptValue : PredefinedValue
    {
        protected bool m_initialized;

        public ScriptValue(string name, double initialvalue) : base(name, double.IsNaN(initialvalue) ? 0 : initialvalue) {
            m_initialized = !double.IsNaN(initialvalue);
        }

        public bool IsInitialized()
        {
            return m_initialized;
        }

        public override bool IsPredefined()
        {
            return false; 
        }
    }

    public class ScriptIntValue : PredefinedIntValue
    {
        protected bool m_initialized;

        /// <summary>
        /// The int variant rounds with Math.Round's default to-even mode, so 2.5 becomes 2 and 3.5
        /// becomes 4.
        /// </summary>
        public ScriptIntValue(string name, double initialvalue) : base(name, double.IsNaN(initialvalue) ? 0 : (int)Math.Round(initialvalue)) {
            m_initialized = !double.IsNaN(initialvalue);
        }

        public bool IsInitialized()
        {
            return m_initialized;
        }

        public override bool IsPredefined()
        {
            return false;
        }
    }
}
