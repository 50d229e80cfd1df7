#region Using

using System;
using Evdavik.Algebra.Parsing;
using System.Linq;

#endregion

namespace Evdavik.Algebra
{
    /// <summary>
    /// Provides access to the Evdavik-expression parser
    /// </summary>
    /// <remarks>
    /// Contains a string-vocabulary to define operators, string constants and function names
    /// </remarks>
    public class ExpressionParser
    {
        protected Literal root;
        protected StringParser scr;

        public ExpressionParser()
        {
            CreateVocabulary();
            CreateParserCore();
        }

        public ExpressionParser(Vocabulary voc)
        {
            if (voc == null) throw new ArgumentNullException("voc");
            vocabulary = voc;
            CreateParserCore();
        }

        public bool GeneralPreCompute { get; set; } = true;


        /// <summary>
        /// Creates the vocabulary
        /// </summary>
        /// <remarks>
        /// This method has to create a <c>Vocabulary</c>-object and fill it with simbols, strings and functions
        /// To customize the expression parser this method is virtual and can overriden by a descendant
        /// If the descendand already provides a vocabulary-object this method shouldn't touch it
        /// and throw an exception.
        /// </remarks>
        protected virtual void CreateVocabulary()
        {
            if (vocabulary!=null)
                throw new NotSupportedException();
            
            vocabulary = new Vocabulary();
        }

        protected virtual void CreateParserCore()
        {
            // The string parser is built from the vocabulary, so the vocabulary must be set before
            // this is called.
            scr = new StringParser(vocabulary.parserconstants, string.Empty);
        }

        public Vocabulary vocabulary { get; protected set; }

        public override string ToString()
        {
            return root?.ToString() ?? string.Empty;
        }

        public ExOperator[] Run(string line, object custom, out string error, Type requestedType)
        {
            ExOperator[] operations = null;
            try
            {
                ParseString(line);
                ParsePrecedence();
                var opst = new OpStack();
                opst.custom = custom;
                if (!TypeChecking(requestedType, GeneralPreCompute, opst))
                    throw new CalcException(CalcResult.cr_syntax, line);

                // The operations come off the stack in reverse, so Reverse puts them back into
                // execution order.
                operations = opst.Cast<ExOperator>().Reverse().ToArray();
                error = string.Empty;
                
                return operations;
            }
            catch(Exception e)
            {
                // Errors are returned instead of thrown, and on failure the result is null. Only
                // the first inner exception is added to the message.
                error = e.Message;

                if (e.InnerException != null)
                    error += "; " + e.InnerException.Message;

                return null;
            }
            finally
            {
                // root is always cleared, so the same parser can be used for the next line.
                root = null;
            }
        }




        public Expression ParseString(string line)
        {
            ExpressionTreeBuilder e = new ExpressionTreeBuilder(scr);
            CharacterParseCache a = vocabulary.CharacterParseCache();

            scr.Reset(line);
            while (scr.FindItem())
            {
                a.Parse(scr.NextCharacter(), e);
            }

            // Unclosed braces throw cr_braces, because Throw is true here.
            Expression root = e.CloseStream(true);

            this.root = root;

            return root;
        }

        private bool TypeChecking(Type requested, bool precompute, OpStack operations)
        {
            return root.TypeChecking(requested, precompute, operations);
        }

        private bool ParsePrecedence()
        {
            root = root.ParsePrecedence();
            return true;
        }

        public virtual void Reset()
        {
            root = null;
        }
    }
}
