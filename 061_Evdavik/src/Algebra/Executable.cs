/*
 * Holds a flat list of ExOperators that form a stack program, together with a line map and the
 * errors and warnings collected while building it. The program can be interpreted on an OpStack
 * (Run, RunFast and the stepping debugger) or turned once by CreateLambda into delegates over a
 * PropertyProvider. Each Add call first records the index of the first operator it appends, so
 * DebugInfo is sorted by operation index and both line and operation lookups scan it. Any
 * exception while running or compiling is wrapped in a RuntimeException that carries the line and
 * file of the failing operator.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using Evdavik.Properties;
using Evdavik.Compiler;

namespace Evdavik.Algebra
{
    public class Executable
    {
        /// <summary>
        /// One record type serves both errors and warnings; errors coming from
        /// AddOperations(Operation) always have column 0.
        /// </summary>
        protected class Error
        {
            public readonly int line;
            public readonly int column;
            public readonly string message;

            public Error(int line, int column, string message)
            {
                this.line = line;
                this.column = column;
                this.message = message;
            }

            public override string ToString()
            {
                return string.Format("Zeile:{0} Spalte:{1} {2}", line, column, message);
            }
        }

        protected class Debug
        {
            public readonly int line;
            public readonly string file;
            public readonly int operationindex;

            public Debug(int operation, int line, string file)
            {
                operationindex = operation;
                this.line = line;
                this.file = file;
            }
        }

        public class RuntimeException : Exception
        {
            public readonly int line;
            public readonly string file;

            public RuntimeException(Exception inner, int line, string file) : base(string.Empty, inner)
            {
                this.line = line;
                this.file = file;
            }

            /// <summary>
            /// A line of 0 means that no source position was found.
            /// </summary>
            public override string Message
            {
                get
                {
                    return line > 0 ? string.Format("Laufzeitfehler Zeile {0}", line) : "Laufzeitfehler"
;
                }
            }

            /// <summary>
            /// Walks the chain of inner exceptions: a RuntimeException wrapping a CalcException
            /// gives two messages joined by CRLF.
            /// </summary>
            public string CompleteMessage
            {
                get
                {
                    List<string> slist = new List<string>();
                    Exception e = this;
                    while (e != null)
                    {
                        slist.Add(e.Message);
                        e = e.InnerException;
                    }
                    return string.Join("\r\n", slist.ToArray());
                }
            }
        }

        /// <summary>
        /// Kept in execution order; the operators communicate only through the OpStack they are run
        /// on.
        /// </summary>
        public readonly List<ExOperator> Operators;

        protected readonly List<Error> Errors;
        protected readonly List<Error> Warnings;

        /// <summary>
        /// One entry per Add call, holding the index of the first operator that call appended.
        /// </summary>
        protected readonly List<Debug> DebugInfo;

        public Func<PropertyProvider, object> ObjectLambda;
        public Delegate TypedLambda;

        public Executable()
        {
            Operators = new List<ExOperator>();
            Errors = new List<Error>();
            Warnings = new List<Error>();
            DebugInfo = new List<Debug>();
        }

        public void AddOperations(Operation op, int line, string file)
        {
            // The index is stored before appending, so the entry points at the first of op's
            // operators. If op reports an error, its operators are still added.
            DebugInfo.Add(new Debug(Operators.Count, line, file));  //Wichtig immer index im Operator-Listen-Array abspeichern
            Operators.AddRange(op.operators);
            if (!string.IsNullOrEmpty(op.error))
                AddError(line, 0, op.error);
        }

        public void AddOperation(ExOperator op, int line, string file)
        {
            // This stores Operators.Count, so the entry points at the
            // position where op is added.
            DebugInfo.Add(new Debug(Operators.Count, line, file));
            Operators.Add(op);
        }

        public void AddOperations(IEnumerable<ExOperator> op, int line, string file)
        {
            DebugInfo.Add(new Debug(Operators.Count, line, file));
            Operators.AddRange(op);
        }


        public void AddError(int line, int column, string message)
        {
            Errors.Add(new Error(line, column, message));
        }

        public void AddWarning(int line, int column, string message)
        {
            Warnings.Add(new Error(line, column, message));
        }

        /// <summary>
        /// When StartDebug or StepTo have left a stack, execution resumes on it from the first
        /// operator of DebugLine and the debug state is cleared; otherwise it starts on a fresh
        /// stack. The param becomes the stack's custom value for the operators.
        /// </summary>
        public void Run(object param)
        {
            OpStack os;
            int operationindex = -1;
            try
            {
                int st = 0;
                
                if(DebugStack!=null)
                {
                    os = DebugStack;
                    st = OperationIndexFromLine(DebugLine);
                    DebugStack = null;
                }
                else
                    os = new OpStack();
                
                os.custom = param;

                // operationindex lives outside the try so that the catch can find the line of the
                // operator that failed.
                for (operationindex = st; operationindex < Operators.Count; operationindex++)
                    Operators[operationindex].Execute(os);
                
                
            }
            catch (Exception inner)
            {
                Debug debug = DebugLineFromOperation(operationindex);
                if(debug != null)
                    throw new RuntimeException(inner, debug.line, debug.file);
                throw new RuntimeException(inner, 0, string.Empty);
            }
        }

        /// <summary>
        /// Runs ToExpression over all operators, with the parameter expression as custom so
        /// operators can refer to the PropertyProvider. The one element left on the stack becomes
        /// the lambda body. If anything else remains, the program is not a single expression, and
        /// that exception is wrapped like a runtime error.
        /// </summary>
        public void CreateLambda()
        {
            ParameterExpression pe = Expression.Parameter(typeof(PropertyProvider), "_pp_");

            var os = new OpStack();
            os.custom = pe;
            int operationindex = -1;
            try
            {
                
                for (operationindex = 0; operationindex < Operators.Count; operationindex++)
                    Operators[operationindex].ToExpression(os);

                Expression result = (Expression)os.Pop();

                if (os.Count != 0)
                    throw new InvalidOperationException();

                // compile it to a typed delegate
                TypedLambda = Expression.Lambda(result, pe).Compile();

                // make a lambda of the conversion
                Expression<Func<PropertyProvider, object>> e2 = Expression.Lambda<Func<PropertyProvider, object>>(Expression.Convert(result, typeof(object)), pe);
                // ObjectLambda boxes the result, so callers can use it without knowing the
                // expression's type.
                ObjectLambda = e2.Compile();

                TypedLambda = Expression.Lambda(result, pe).Compile();
            }
            catch (Exception inner)
            {
                Debug debug = DebugLineFromOperation(operationindex);
                if (debug != null)
                    throw new RuntimeException(inner, debug.line, debug.file);
                throw new RuntimeException(inner, 0, string.Empty);
            }
        }

        /// <summary>
        /// Skips the debug-resume logic and runs on the caller's stack, so whatever the operators
        /// leave on st is visible to the caller afterwards.
        /// </summary>
        public void RunFast(OpStack st)
        {
            int operationindex = -1;
            try
            {
                for (operationindex = 0; operationindex < Operators.Count; operationindex++)
                    Operators[operationindex].Execute(st);
            }
            catch (Exception inner)
            {
                Debug debug = DebugLineFromOperation(operationindex);
                if(debug != null)
                    throw new RuntimeException(inner, debug.line, debug.file);
                throw new RuntimeException(inner, 0, string.Empty);
            }
        }

        public void RunFast(object param)
        {
            RunFast(new OpStack() { custom=param });
        }

        /// <summary>
        /// Stops before the final operator: with 5 operators only indices 0 to 3 run.
        /// </summary>
        public void RunFastSkipLast(OpStack st)
        {
            int operationindex = -1;
            try
            {
                
                for (operationindex = 0; operationindex < Operators.Count-1; operationindex++)
                    Operators[operationindex].Execute(st);
            }
            catch (Exception inner)
            {
                Debug debug = DebugLineFromOperation(operationindex);
                if (debug != null)
                    throw new RuntimeException(inner, debug.line, debug.file);
                throw new RuntimeException(inner, 0, string.Empty);
            }
        }

        /// <summary>
        /// A non-null DebugStack marks a debug session. DebugLine is the next line to run: 0 at the
        /// start and -1 once the end is reached.
        /// </summary>
        protected OpStack DebugStack;
        protected int DebugLine;
        
        public void StartDebug()
        {
            DebugStack = new OpStack();
            DebugLine = 0;
        }
        
        /// <summary>
        /// Needs StartDebug first. It runs from the first operator of DebugLine up to, but not
        /// including, the first operator of runtoline, on the same stack each time.
        /// </summary>
        public void StepTo(object param, int runtoline)
        {
            int operationindex = -1;
            DebugStack.custom = param;
            try
            {
                int rt1 = OperationIndexFromLine(DebugLine);
                int rt2 = OperationIndexFromLine(runtoline);

                for (operationindex = rt1; operationindex < rt2; operationindex++)
                    Operators[operationindex].Execute(DebugStack);

                // Reaching Operators.Count ends the session, so DebugLine becomes -1 and
                // DebugFinished reports true.
                DebugLine = (rt2 == Operators.Count) ? -1 : runtoline;
            }
            catch (Exception inner)
            {
                Debug debug = DebugLineFromOperation(operationindex);
                if (debug != null)
                    throw new RuntimeException(inner, debug.line, debug.file);
                throw new RuntimeException(inner, 0, string.Empty);
            }
        }

        public void StopDebug()
        {
            DebugStack = null;
        }

        public bool IsDebugging()
        {
            return DebugStack != null;
        }

        public bool DebugFinished()
        {
            return DebugLine < 0;
        }

        public int LineFromOperation(int operationindex)
        {
            return DebugLineFromOperation(operationindex).line;
        }
        public int NextDebugLine(int currentline)
        {
            if (currentline == 0)
                return DebugInfo[0].line;

            for (int i = 0; i < DebugInfo.Count; i++)
            {
                if (DebugInfo[i].line == currentline)
                {
                    if (i != (DebugInfo.Count - 1))
                        return DebugInfo[i + 1].line;
                    return LastLine + 1;
                }
            }
            return 0;
        }

        /// <summary>
        /// Returns the last entry whose operationindex is not above the given index. With entries
        /// at 0, 3 and 7, index 5 gives the entry at 3, index -1 gives the first entry, and index 9
        /// gives the last one.
        /// </summary>
        protected Debug DebugLineFromOperation(int operationindex)
        {
            for (int o = 1; o < DebugInfo.Count; o++)
                if (DebugInfo[o].operationindex > operationindex)
                    return DebugInfo[o - 1];

            return DebugInfo[DebugInfo.Count - 1];
        }

        protected int OperationIndexFromLine(int line)
        {
            for (int d = 0; d < DebugInfo.Count; d++)
                if (DebugInfo[d].line >= line)
                    return DebugInfo[d].operationindex;

            if (DebugInfo.Count > 0 && line == (DebugInfo[DebugInfo.Count - 1].line + 1))
                return Operators.Count;

            return -1;
        }

        public bool HasErrors()
        {
            return Errors.Count > 0;
        }

        public bool HasWarnings()
        {
            return Warnings.Count > 0;
        }

        public IEnumerable<string> GetErrorsSimple()
        {
            return Errors.Select(x => x.message);
        }

        public string[] GetErrors()
        {
            string[] p = new string[Errors.Count];
            for (int i = 0; i < Errors.Count; i++)
                p[i] = "Error: " + Errors[i].ToString();

            return p;
        }
        public string[] GetWarnings()
        {
            string[] p = new string[Warnings.Count];
            for (int i = 0; i < Warnings.Count; i++)
                p[i] = "Warning: " + Warnings[i].ToString();

            return p;
        }

        public ExOperator[] Operations()
        {
            return Operators.ToArray();
        }

        public string ToCSharpString()
        {
            return ToCSharpString(new CodeGeneratorArguments(new Formatter.CSharpFormatter()) { PrevPeriodCall = new PrevPeriod(false) });
        }

        /// <summary>
        /// Pushes every operator so the last is on top, then drops it. Code is generated from the
        /// one before it, whose ToCodeString pops its own operands from the same stack.
        /// </summary>
        public string ToCSharpString(CodeGeneratorArguments args)
        {
            args.stack.Clear();
            foreach (ExOperator e in Operators)
                args.stack.Push(e);

            args.stack.Pop();
            return args.stack.Pop().ToCodeString(args);
        }

        /// <summary>
        /// Uses the same stack walk as ToCSharpString, and DependencyList drops duplicate item and
        /// group pairs.
        /// </summary>
        public IEnumerable<Dependency> Dependencies()
        {
            Stack<ExOperator> stack = new Stack<ExOperator>();
            foreach (ExOperator e in Operators)
                stack.Push(e);

            stack.Pop();

            DependencyList dl = new DependencyList();

            Dependencies(stack, dl);

            return dl.Items;
        }

        public void Dependencies(Stack<ExOperator> stack, DependencyList dl)
        {
            stack.Pop().Dependencies(stack, dl);
        }

        /// <summary>
        /// With no entries the last line is 1.
        /// </summary>
        public int LastLine
        {
            get
            {
                return DebugInfo.Count == 0 ? 1 : DebugInfo[DebugInfo.Count - 1].line;
            }
        }

        /// <summary>
        /// Valid only if the stack growths of all operators add up to zero.
        /// </summary>
        public bool CheckValidity()
        {
            int a = 0;
            for (int o = 0; o < Operators.Count; o++)
                a += Operators[o].StackUse().StackGrowth;

            return a == 0;
        }

        /// <summary>
        /// The peak is taken as the current depth plus the operator's pushes, before its growth is
        /// applied. With curst 2 and an operator that pushes 1 and has growth -1, maxst becomes at
        /// least 3 and curst becomes 1.
        /// </summary>
        public int StackSize()
        {
            int curst = 0;
            int maxst = 0;
            for (int o = 0; o < Operators.Count; o++)
            {

                StackUse r = Operators[o].StackUse();

                if ((curst + r.push) > maxst)
                    maxst = curst + r.push;

                curst += r.StackGrowth;
            }
            return maxst;
        }

    }
}
