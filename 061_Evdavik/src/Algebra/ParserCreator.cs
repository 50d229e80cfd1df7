/*
 * Builds the ExpressionParser for a compile request and stores it on the CompileParam. One
 * overload creates a vocabulary with invariant-culture numbers and adds one function per request
 * variable. The other uses a vocabulary supplied by the caller. Both register Diff, Prev, Exists,
 * Parameter and BoolParameter, then call the OnParserCreated hook. The static constructor
 * registers a factory for this class with Central under the key "ParserCreator".
 */
using System.Globalization;

using Evdavik.Algebra.Variables;
using Evdavik.Intern;
using Evdavik.Properties;

namespace Evdavik.Algebra
{
    public class ParserCreator : IParserCreator
    {
        public static CentralKey<IParserCreator> DefaultInstance;

        static ParserCreator()
        {
            DefaultInstance = (CentralKey<IParserCreator>)"ParserCreator";            
            Central.Instance.SetInformation(
                new StandaloneServiceInformation<IParserCreator>(
                DefaultInstance, () => new ParserCreator())
            );
        }
        public void CreateParser(CompileParam c)
        {
            var voc = new Vocabulary() { NumberFormatInfo = CultureInfo.InvariantCulture.NumberFormat };

            // Variables are added before the built-in functions.
            foreach (var v in c.variables)
                voc.AddFunction(CreateFunction(voc, v, false));
            voc.AddFunction(new DiffFunction("Diff", 0, Function.FunctionStyle.noprecompute));
            voc.AddFunction(new PrevFunction("Prev", 0, Function.FunctionStyle.noprecompute));
            voc.AddFunction(new ExistsFunction("Exists", 0, Function.FunctionStyle.noprecompute));
            // When the request carries Params, the parameter functions are noprecompute; otherwise
            // they are readonlysource.
            voc.AddFunction(new ParamFunction("Parameter", 0, 
                c.Params!=null?Function.FunctionStyle.noprecompute:  Function.FunctionStyle.readonlysource));
            voc.AddFunction(new BoolParamFunction("BoolParameter", 0, 
                c.Params != null ? Function.FunctionStyle.noprecompute : Function.FunctionStyle.readonlysource));

            ExpressionParser ep = new ExpressionParser(voc);
            c.ep = ep;
            OnParserCreated(c);
        }
        public void CreateParser(CompileParam c, Vocabulary voc)
        {            
            voc.AddFunction(new DiffFunction("Diff", 0, Function.FunctionStyle.noprecompute));
            voc.AddFunction(new PrevFunction("Prev", 0, Function.FunctionStyle.noprecompute));
            voc.AddFunction(new ExistsFunction("Exists", 0, Function.FunctionStyle.noprecompute));
            voc.AddFunction(new ParamFunction("Parameter", 0,
                c.Params != null ? Function.FunctionStyle.noprecompute : Function.FunctionStyle.readonlysource));
            voc.AddFunction(new BoolParamFunction("BoolParameter", 0,
                c.Params != null ? Function.FunctionStyle.noprecompute : Function.FunctionStyle.readonlysource));

            ExpressionParser ep = new ExpressionParser(voc);
            c.ep = ep;
            OnParserCreated(c);
        }
        public virtual void OnParserCreated(CompileParam c)
        {
        }

        /// <summary>
        /// isconst overrides the rank. Otherwise rank 0 gives a scalar function, 1 an array
        /// function and 2 a matrix function; any other rank gives null.
        /// </summary>
        protected internal static Function CreateFunction(Vocabulary voc, IVariable v, bool isconst)
        {
            if (isconst)
                return new VariableFunction(v, Function.FunctionStyle.isconst, 0);
            switch (v.VariableRank)
            {
                case 0:
                    return new VariableFunction(v, Function.FunctionStyle.noprecompute, 1);
                case 1:
                    return new ArrayVariableFunction(v, Function.FunctionStyle.noprecompute);
                case 2:
                    return new MatrixVariableFunction(v, Function.FunctionStyle.noprecompute);
                default:
                    return null;
            }
        }
    }
}
