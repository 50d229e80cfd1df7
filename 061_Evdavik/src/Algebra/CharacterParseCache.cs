/*
 * Dispatch table mapping the next input character to the parse operation registered for its sign.
 * Parse runs that operation on the tree builder. Characters below 128 index a 128-slot array,
 * where a letter is registered under both its upper- and lower-case slot. Every other character
 * shares one universal operation. Registering a second operation for an occupied slot wraps both
 * in a ParseStringOperationList.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.Algebra
{
    public class CharacterParseCache
    {
        readonly IParseStringOperation[] m_operators;
        IParseStringOperation m_universal;

        public CharacterParseCache()
        {
            this.m_operators = new IParseStringOperation[128];
        }

        public IParseStringOperation this[char c] { get { return this.m_operators[c]; } }

        public void Add(IParseStringOperation fn)
        {
            // Uppercasing first folds case together. For example, sign 'x' gives 88 ('X'), and the
            // operation is stored at slots 88 and 120.
            int c = Char.ToUpper(fn.Sign);            
            if (c < 128)
            {
                if (m_operators[c] == null)
                {
                    this.m_operators[c] = fn;

                    if (Char.IsUpper((char)c))
                    {
                        int c_index = Char.ToLower((char)c);
                        this.m_operators[c_index] = this.m_operators[c];
                    }
                }
                else if(this.m_operators[c] is ParseStringOperationList list)                                    
                    list.Add(fn);
                else
                {
                    // The lower-case slot must be repointed as well, or it would keep only the
                    // first operation.
                    this.m_operators[c] = new ParseStringOperationList(this.m_operators[c], fn);
                    if (Char.IsUpper((char)c))
                    {
                        int c_index = Char.ToLower((char)c);
                        this.m_operators[c_index] = this.m_operators[c];
                    }
                }
            }
            else
                AddUniversal(fn);
        }
        public void AddRange(IEnumerable<IParseStringOperation> fn)
        {
            foreach (var fp in fn)
                Add(fp);
        }
        public void AddUniversal(IParseStringOperation fn)
        {
            if (m_universal == null)
                m_universal = fn;
            else if(this.m_universal is ParseStringOperationList list)            
                list.Add(fn);            
            else
                m_universal = new ParseStringOperationList(m_universal, fn);
        }

        /// <summary>
        /// Throws InvalidOperationException when nothing is registered for the character or when
        /// the operation returns false.
        /// </summary>
        public void Parse(char next, ExpressionTreeBuilder stl)
        {
            IParseStringOperation op;
            if (next < 128)
                op = m_operators[next];
            else
                op = m_universal;

            if (op == null)
                throw new InvalidOperationException();
            if (op.Parse(stl) == false)
                throw new InvalidOperationException();
        }
    }
}
