/*
 * Turns a formula string into an array of ExOperator through ExpressionParser.Run and keeps any
 * error text it reports. Evaluation runs every operator in order against a new OpStack and returns
 * the value left on top. Every constructor just calls the matching Parse overload. Overloads that
 * take no parser create a new ExpressionParser, and overloads that take no type pass
 * typeof(double).
 */
using System;
using System.Text;


namespace Evdavik.Algebra
{
    /**
     * @brief Classe de définition d'une opération mathématique sous forme de chaîne de caractère 
     */
    public class Operation
    {
        /// <summary>
        /// Leaves operators and error null, so Run and ToString return null until a Parse overload
        /// is called.
        /// </summary>
        public Operation()
        { }

        public Operation(String formula)
        {
            Parse(formula);
        }

        public Operation(String formula, Object custom)
        {
            Parse(formula, custom);
        }

        public Operation(String formula, ExpressionParser ep)
        {
            Parse(formula, ep);
        }

        public Operation(String formula, ExpressionParser ep, Object custom)
        {
            Parse(formula, ep, custom);
        }

        /// <summary>
        /// The requested type goes straight to the parser; every other overload fixes it to double.
        /// </summary>
        public Operation(String formula, ExpressionParser ep, Object custom, Type requested)
        {
            Parse(formula, ep, custom, requested);
        }

        /** @brief Liste des opérateurs */
        public ExOperator[] operators { get; private set; }

        /** @brief Détails de la dernière erreur de compilation */
        private String m_error;
        /// <summary>
        /// Every Parse overload overwrites this through the out parameter, so it describes only the
        /// latest parse.
        /// </summary>
        public String error { get { return m_error; } }

        #region Parse

        public void Parse(String formula)
        {
            /* Init */
            var parser = new ExpressionParser();

            /* Parsing */
            operators = parser.Run(formula, null, out m_error, typeof(double));
        }

        public void Parse(String formula, Object custom)
        {
            /* Init */
            var parser = new ExpressionParser();

            /* Parsing */
            operators = parser.Run(formula, custom, out m_error, typeof(double));
        }

        /// <summary>
        /// Reuses the caller's parser instead of building one, and passes null as custom.
        /// </summary>
        public void Parse(String formula, ExpressionParser ep)
        {
            /* Parsing */
            operators = ep.Run(formula, null, out m_error, typeof(double));
        }

        public void Parse(String formula, ExpressionParser ep, Object custom)
        {
            /* Parsing */
            operators = ep.Run(formula, custom, out m_error, typeof(double));
        }

        public void Parse(String formula, ExpressionParser ep, Object custom, Type requested)
        {
            /* Parsing */
            operators = ep.Run(formula, custom, out m_error, requested);
        }
        #endregion

        public object Run(bool NoReturnValue)
        {
            return Run(null, NoReturnValue);
        }

        /// <summary>
        /// Each call builds a new OpStack, so nothing carries over between runs, and operators can
        /// read param through os.custom. With NoReturnValue true the stack is never popped and a
        /// boxed 0 comes back. If parsing failed, the error string is returned in place of a
        /// result, so callers should check the returned type.
        /// </summary>
        public object Run(object param, bool NoReturnValue)
        {
            if (operators != null)
            {
                OpStack os = new OpStack();
                os.custom = param;
                for (int i = 0; i < operators.Length; i++)
                    operators[i].Execute(os);
                if (NoReturnValue)
                    return 0;
                else
                    return os.Pop();
            }
            else
                return error;
        }

        /** @brief Reconstruit la formule de la méthode */
        public override String ToString()
        {
            if (operators != null)
            {
                var ret = new StringBuilder();
                for (int i = 0; i < operators.Length; i++)
                {
                    // A space follows every operator, so two operators printing "a" and "b" give
                    // "a b " with a trailing space.
                    ret.Append(operators[i].ToString());
                    ret.Append(" ");
                }
                return ret.ToString();
            }
            else
                return error;
        }
    }
}
