/*
 * Holds functions by name in a dictionary built with a case-insensitive ordinal comparer, and
 * turns them into parse-string operations with the longest names first. The names can first be
 * filtered to identifier-like ones. Each name becomes an alphabetic or a symbolic case operator
 * depending on its first character.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Collections;

namespace Evdavik.Algebra
{
    public class FunctionCache
    {
        #region Constructors
        public FunctionCache()
        {
            m_functions = new NullableDictionary<string, Function>(StringComparer.OrdinalIgnoreCase);
        }

        public FunctionCache(IEnumerable<Function> functions)
            : this()
        {
            Add(functions);
        }

        #endregion Constructors

        #region Public Properties
        public IEnumerable<Function> Functions { get { return m_functions.Values; } }

        #endregion Public Properties

        #region Public Methods

        /// <summary>
        /// Any exception from the dictionary's Add is rethrown as InvalidOperationException
        /// carrying the function name, with the original as the inner exception.
        /// </summary>
        public void Add(Function fn)
        {
            try
            {
                m_functions.Add(fn.Name, fn);
            }
            catch(Exception ex)
            {
                throw new InvalidOperationException("Einfügefehler für " + fn.Name, ex);
            }
        }

        public void Add(IEnumerable<Function> fn)
        {
            foreach (var f in fn)
            {
                Add(f);
            }
        }

        public Function FindFunction(string term)
        {
            return m_functions[term];
        }

        public IEnumerable<IParseStringOperation> ToParseStringOperation(Literal.LiteralType style, bool FilterValidName)
        {
            IEnumerable<KeyValuePair<string, Function>> target = m_functions;

            if (FilterValidName)
            {
                // Keeps only names that pass IsValidVariableName, so symbolic names such as "+"
                // are left out.
                target = target.Where(x => IsValidVariableName(x.Key));
            }

            // Longer names come first, e.g. "sinh" before "sin"; a name starting with a letter or
            // digit gets CaseAlphaOperator, others such as "+" get CaseOperator.
            return target.OrderByDescending(x => x.Key.Length)
                 .Select<KeyValuePair<string, Function>, IParseStringOperation>
                 (item => char.IsLetterOrDigit(item.Key[0]) ?
                      (IParseStringOperation)(new CharacterSwitch.CaseAlphaOperator(item.Key, item.Value, style)) :
                      (IParseStringOperation)(new CharacterSwitch.CaseOperator(item.Key, item.Value, style)));

        }

        /// <summary>
        /// Accepts a name whose first character is a letter, '_' or '@' and whose other characters
        /// are letters, digits, '_' or '@'; "x1" passes, while "1x" and "a-b" fail. An empty name
        /// makes First() throw.
        /// </summary>
        public static bool IsValidVariableName(string name)
        {
            char firstChar = name.First();
            if (!char.IsLetter(firstChar) && firstChar != '_' && firstChar != '@')
                return false;
            foreach (var c in name)
            {
                if (!char.IsLetterOrDigit(c) && c != '_' && c != '@')
                    return false;
            }

            return true;
        }
        #endregion Public Methods

        #region Protected Data
        protected readonly NullableDictionary<string, Function> m_functions;
        #endregion Protected Data
    }
}
