/*
 * Creates internal, changeless double properties whose initial value is a signed sum of formula
 * arguments, and reuses one when the same arguments come back. CreateConstant sorts the argument
 * list and searches the constants already made. If none matches, it builds a template named with a
 * running counter, adds it to the caller's temporary template and records the argument snapshot
 * for later lookups. CreateFormula turns the arguments into the C# initializer string.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Evdavik.Compiler;
using Evdavik.Algebra;
using Evdavik.Algebra.Formatter;
using Evdavik.Properties;
using Evdavik.Algebra.Parsing;
using Evdavik.Algebra.Optimization.Terms;

namespace Evdavik.Algebra.Optimization
{
    public class ChangelessConstants
    {
        /// <summary>
        /// Record of one created constant: the generated name, plus the sorted arguments that were
        /// used as its lookup key.
        /// </summary>
        protected class CConstant
        {
            public string name;
            public FunctionArgument[] arguments;

            /// <summary>
            /// Compares element by element in order, so both sides must already be sorted the same
            /// way; sign and argument must both match. Two empty lists compare equal.
            /// </summary>
            public bool Equals(List<FunctionArgument> list)
            {
                if (arguments.Length != list.Count)
                    return false;

                for (int i = 0; i < arguments.Length; i++)
                {
                    if (arguments[i].Negative != list[i].Negative || !arguments[i].argument.Equals(list[i].argument))
                        return false;
                }
                return true;
            }
        }

        /// <summary>
        /// Only ever incremented, so the first name handed out is "_CONST_1" and names are not
        /// reused within one instance.
        /// </summary>
        protected int m_constcount;
        private List<CConstant> m_constants;

        public ChangelessConstants()
        {
            this.m_constants = new List<CConstant>();
        }


        /// <summary>
        /// Sorts the caller's list in place, so the caller sees it reordered afterwards; lookup is
        /// a linear scan over every constant made so far.
        /// </summary>
        public string CreateConstant(PropertyTemplate temporary, List<FunctionArgument> arguments)
        {
            // Sorting first lets the same arguments given in a different order find the existing
            // constant, since Equals is order-sensitive.
            arguments.Sort(new SortAlphabetic());
            for (int i = 0; i < m_constants.Count; i++)
            {
                if (m_constants[i].Equals(arguments))
                    return m_constants[i].name;
            }
            // create new constant
            this.m_constcount++;
            var name = "_CONST_" + this.m_constcount.ToString();
            var template = new PropertyDataTemplate<double>(name);
            template.SetAttribute<bool>(AccessorAttributes.InternalAttribute, true);
            template.SetAttribute<bool>(AccessorAttributes.ChangelessAttribute, true);
            template.SetAttribute<string>(AccessorAttributes.InitializeAttribute, CreateFormula(arguments));
            temporary.AddValue(template);
            // ToArray copies the list, so later changes to the caller's list do not alter the
            // stored key.
            m_constants.Add(new CConstant() { name = name, arguments = arguments.ToArray() });
            return name;
        }

        /// <summary>
        /// A sign is written before every term except a leading positive one; for example (+a, -b)
        /// gives "a-b" and (-a, +b) gives "-a+b". An empty list gives "".
        /// </summary>
        protected string CreateFormula(List<FunctionArgument> arguments)
        {
            StringBuilder sb = new StringBuilder();
            foreach (FunctionArgument fa in arguments)
            {
                if (sb.Length > 0 || fa.Negative)
                    sb.Append(fa.Negative ? '-' : '+');
                sb.Append(fa.argument.ex.ToCodeString(new CodeGeneratorArguments(new CSharpFormatter())));
            }
            return sb.ToString();
        }
    }
}
