/*
 * Combines several parse operations that share one sign into a single operation and tries them in
 * the order they were added. Signs are compared upper-cased, and a '\0' sign on either side
 * matches any sign. Once the last entry added through Add reports SingleChar, Add refuses further
 * entries.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.Algebra
{
    /// <summary>
    /// overly simple list implementation of IParseStringOperation containers
    /// </summary>
    public class ParseStringOperationList : IParseStringOperation
    {
        public char Sign { get; private set; }
        /// <summary>
        /// Reads the last entry; the constructor adds two entries before any caller can reach this.
        /// </summary>
        public bool SingleChar { get { return m_operations[m_operations.Count - 1].SingleChar; } }

        public ParseStringOperationList(IParseStringOperation initial, IParseStringOperation second)
        {
            this.Sign = char.ToUpper(initial.Sign);
            m_operations = new List<IParseStringOperation>();
            this.Add(initial);
            this.Add(second);
        }

        public void Add(IParseStringOperation initial)
        {
            if (!Match(initial))
                throw new InvalidOperationException("ParseOperation Sign mismatch");
            // Count is checked first, so SingleChar is never read on an empty list.
            if (m_operations.Count > 0 && SingleChar)
                throw new InvalidOperationException("cannot add more operations, after single char operation");
            else
                m_operations.Add(initial);
        }

        public void AddRange(IEnumerable<IParseStringOperation> initial)
        {
            foreach(var o in initial)
                if (!Match(o))
                    throw new InvalidOperationException("ParseOperation Sign mismatch");
            m_operations.AddRange(initial);
        }

        public bool Parse(ExpressionTreeBuilder stl)
        {
            // Stops at the first operation whose Parse returns true, so later entries are not
            // tried.
            for (int i = 0; i < m_operations.Count; i++)
                if (m_operations[i].Parse(stl))
                    return true;
            return false;
        }

        private bool Match(IParseStringOperation second)
        {
            // Example: a list with sign 'A' accepts 'a' or 'A'; a list whose first entry had sign
            // '\0' accepts any sign.
            return Sign == char.ToUpper(second.Sign) 
                || Sign=='\0' 
                || second.Sign == '\0';
        }

        private List<IParseStringOperation> m_operations;
    }
}
