/*
 * Rewrites compiled formulas to fold constants. FindSemiConst first replaces every operator that
 * evaluates to a constant with a literal, then rebuilds each formula as a FunctionTree and lets
 * CheckFunction rewrite it. CheckFunction sends each function node to the SemiOptFunction
 * registered under its name, and the rules below share that delegate signature; a node whose
 * arguments are all literals is evaluated outright; then the arguments are visited. A rule that
 * changes the tree sets bModified and adds a numbered note, and only then is the formula
 * recomposed and its dependencies rebuilt.
 */
#pragma warning disable CA1308 // mit ToUpperInvariant() vereinheitlichen

using Evdavik.Algebra.Optimization.Terms;
using Evdavik.Algebra.Variables;
using System.Collections.Generic;
using System.Linq;
using static Evdavik.Algebra.Optimization.OptimizeMath;

namespace Evdavik.Algebra.Optimization
{
    public static class OptimizeMath
    {
        private static bool OptimizeFullConst(ExecutableItem item, PropertyAnalysis2 pa)
        {
            // Works in place on the formula's own operator list.
            List<ExOperator> execs = item.exe.Operators;
            bool modified = false;
            for (int i = 0; i < execs.Count; i++)
            {
                // Existing literals are skipped, so the result is true only when something was
                // actually replaced.
                if (PVTClass.IsConstant(execs[i], out double d)
                &&!(execs[i] is ConstExOperator))
                {
                    execs[i] = new ConstExOperator(d);
                    modified = true;
                }
            }
            return modified;
        }
        private static bool OptimizeSemiConst(ExecutableItem formula, PropertyAnalysis2 pa, TemplateAnalysis2 ta)
        {
            List<ExOperator> execs = formula.exe.Operators;
            MathAnnex ann = new MathAnnex();

            // CheckFunction may return a different root, so the result is reassigned.
            FunctionTree ft = new Terms.FunctionTree(formula.exe);
            ft = CheckFunction(ft, ann);
            if (ann.bModified)
            {
                // The final operator is saved and re-appended after the composed tree, so it
                // survives the rewrite.
                ExOperator last = execs.Last();
                execs.Clear();
                ft.Compose(execs);

                execs.Add(last);
                foreach (string s in ann.comments)
                {
                }
                // A snapshot is iterated because RemoveBaseForMe can change the dependency lists;
                // the old links are dropped, and UpdateDependencies rebuilds them from the
                // rewritten formula.
                foreach (PropertyAnalysis2 p in formula.DependsFrom.ToList())
                {
                    p.RemoveBaseForMe(pa);
                }
                formula.UpdateDependencies(ta, pa);
                return true;
            }
            else return false;
        }

        public static int FindSemiConst(TemplateAnalysis2 ta, Authorities auth)
        {
            // The full-constant pass runs first, so the tree pass already sees literals; the
            // result is the sum of what the two Iterate calls return.
            return 0 + OptimizeSynonyms2.Iterate(
                ta.UsedExecutable,
                delegate (PropertyAnalysis2 pa) { return OptimizeFullConst(pa.Item as ExecutableItem, pa); })
                + OptimizeSynonyms2.Iterate(
                ta.UsedExecutable,
                delegate (PropertyAnalysis2 pa) { return OptimizeSemiConst(pa.Item as ExecutableItem, pa, ta); })
                ;
        }

        internal static FunctionTree CheckFunction(FunctionTree ft, MathAnnex comments)
        {
            if (ft.ex is FuncExOperator)
            {
                FuncExOperator fex = ft.ex as FuncExOperator;
                // If several rules share a name, the first one registered wins.
                SemiOptFunction sosc = ConstantAnalysis.OptFunctions.MathFunctions
                    .Where(x => x.name == fex.FunctionName)
                    .FirstOrDefault();
                // Without a rule, a node whose arguments are all literals is folded; All is true
                // for an empty list, so a function without arguments is folded too.
                if (sosc != null)
                    ft = sosc.Optimize(ft, comments);
                else if (ft.arguments.All(x => x.ex is ConstExOperator))
                    ft = OptimizeMath.GenericConstant(ft, comments);

                // Visits the arguments of the returned tree, which may be a different node than
                // the input; a folded literal has no arguments.
                for (int i = 0; i < ft.arguments.Count; i++)
                    ft.arguments[i] = OptimizeMath.CheckFunction(ft.arguments[i], comments);
            }
            return ft;
        }

        internal static FunctionTree Add(FunctionTree ft, MathAnnex comments)
        {
            // Flattens the sum into terms, simplifies them, rewrites each remaining term, then
            // rebuilds one tree.
            AddTerm at = new AddTerm();
            at.Add(ft, false);
            at.Analyze();
            at.Shorten(comments);
            foreach (var tx in at)
            {
                tx.argument = CheckFunction(tx.argument, comments);
            }
            return at.Rebuild(comments);
        }

        internal static FunctionTree Mul(FunctionTree ft, MathAnnex comments)
        {
            // Same pattern as Add, using the product's Rebuild, which takes no annex.
            ProductTerm at = new ProductTerm();
            at.Add(ft, false);
            at.Analyze();
            at.Shorten(comments);
            foreach (var tx in at)
            {
                tx.argument = CheckFunction(tx.argument, comments);
            }
            return at.Rebuild();
        }

        internal static FunctionTree Div(FunctionTree ft, MathAnnex comments)
        {
            ExOperator divisor = ft.arguments[0].ex;
            ExOperator denominator = ft.arguments[1].ex;
            // Examples: 6/3 becomes 2; 0/x becomes 0; x/0 becomes NaN; x/1 becomes x. With both
            // operands literal, plain double division applies, so 6/0 yields positive infinity.
            if (PVTClass.IsConstant(divisor, out var d1))
            {
                if (PVTClass.IsConstant(denominator, out var d2))
                {
                    comments.bModified = true;
                    comments.comments.Add(string.Format("S005: Div-Const-Function"));
                    return new FunctionTree(new ConstExOperator(d1 / d2));
                }
                else if (d1 == 0)
                {
                    comments.bModified = true;
                    comments.comments.Add(string.Format("S006: Div-Const-Function"));
                    return new FunctionTree(new ConstExOperator(0d));
                }
            }
            else if (PVTClass.IsConstant(denominator, out var d3))
            {
                if (d3 == 0)
                {
                    comments.bModified = true;
                    comments.comments.Add(string.Format("S007: Div-Const-Function"));
                    return new FunctionTree(new ConstExOperator(double.NaN));
                }
                else if (d3 == 1)
                {
                    comments.bModified = true;
                    comments.comments.Add(string.Format("S008: Div-Const-Function"));
                    // The first argument is returned as it is; CheckFunction still visits its
                    // arguments.
                    return ft.arguments[0];
                }
            }
            return ft;
        }
        internal static FunctionTree Sub(FunctionTree ft, MathAnnex comments)
        {
            ExOperator minuend = ft.arguments[0].ex;
            ExOperator subtrahend = ft.arguments[1].ex;

            AddTerm at = new AddTerm();
            at.Add(ft, false);
            at.Analyze();
            if (at.Count > 1)
                at.Rebuild(comments);
            // Examples: 5-3 becomes 2; x-0 becomes x, which is checked again; 0-x becomes
            // Minus(x).
            if (PVTClass.IsConstant(subtrahend, out var d1))
            {
                if (PVTClass.IsConstant(minuend, out var d2))
                {
                    comments.bModified = true;
                    comments.comments.Add(string.Format("S009: Sub-Const-Function"));
                    return new FunctionTree(new ConstExOperator(d2 - d1));
                }
                else if (d1 == 0)
                {
                    comments.bModified = true;
                    comments.comments.Add(string.Format("S010: Sub-Const-Function"));
                    return CheckFunction(ft.arguments[0], comments);
                }
            }
            else if (PVTClass.IsConstant(minuend, out var d3) && d3 == 0)
            {
                // 0 - x becomes Minus(x).
                FunctionTree ft2 = new FunctionTree(new FuncExOperator(new Arity(typeof(Operator).GetMethod("Minus", System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic))));
                ft2.arguments.Add(ft.arguments[1]);
                comments.bModified = true;
                comments.comments.Add(string.Format("S011: Sub-Const-Function"));
                return ft2;
            }
            // x - Minus(y) becomes DoubleAdd(x, y).
            if ((subtrahend is FuncExOperator) && ((FuncExOperator)subtrahend).FunctionName == "Minus")
            {
                FunctionTree ft2 = new FunctionTree(new FuncExOperator(new Arity(ValueOperators.Methods("DoubleAdd")[0])));
                ft2.arguments.Add(ft.arguments[0]);
                ft2.arguments.Add(ft.arguments[1].arguments[0]);
                comments.comments.Add(string.Format("S012: Add-Const-Function"));
                comments.bModified = true;
                return ft2;
            }
            return ft;
        }

        internal static FunctionTree If(FunctionTree ft, MathAnnex comments)
        {
            ExOperator cond = ft.arguments[0].ex;
            // Only a literal bool condition is resolved: true keeps argument 1 and false keeps
            // argument 2; literals of other types leave the If unchanged.
            if (cond is ConstExOperator)
            {
                object o = (cond as ConstExOperator).Constant;
                if (o is bool)
                {
                    comments.bModified = true;
                    comments.comments.Add(string.Format("S001: If-function with constant condition {0} removed", (bool)o));
                    return OptimizeMath.CheckFunction(ft.arguments[(bool)o ? 1 : 2], comments);
                }
            }
            return ft;
        }

        internal static FunctionTree Diff(FunctionTree ft, MathAnnex comments)
        {
            // The first argument must be a variable read; otherwise veo is null and the member
            // accesses below throw.
            VariableExOperator veo = ft.arguments[0].ex as VariableExOperator;
                // Diff(x) becomes DoubleSub of x and the indexed read of x with argument -1.
                FunctionTree ft2 = new FunctionTree(new FuncExOperator(new Arity(ValueOperators.Methods("DoubleSub")[0])))
                {
                    arguments =
                   {
                    new FunctionTree(VariableExOperator.CreateOperator(veo.Variable,typeof(double),0)),
                    new FunctionTree(new IndexedVariableDoubleOperator(veo.Variable, typeof(double)))
                   }
                };
                ft2.arguments[1].arguments.Add(new FunctionTree(new ConstExOperator(-1)));
                comments.bModified = true;
                comments.comments.Add(string.Format("S002: Diff-Function expanded"));
                return ft2;
        }

        internal static FunctionTree Prev(FunctionTree ft, MathAnnex comments)
        {
            VariableExOperator veo = ft.arguments[0].ex as VariableExOperator;
                // Prev(x) becomes an indexed read of x with the constant argument -1, the same
                // form Diff uses.
                FunctionTree ft2 = new FunctionTree(new IndexedVariableDoubleOperator(veo.Variable, typeof(double)));

                ft2.arguments.Add(new FunctionTree(new ConstExOperator(-1)));
                comments.bModified = true;
                comments.comments.Add(string.Format("S003: Prev-Function {0} replaced", ((IVariableDefinition)veo.Variable).VariableName));
                return ft2;
        }

        internal static FunctionTree GenericConstant(FunctionTree ft, MathAnnex comments)
        {
            // Nodes that are not function calls are returned unchanged.
            if(ft.ex is FuncExOperator)
            {
                // The annex's stack is shared across calls; each fold pushes the arguments, runs
                // the function and pops one value.
                OpStack os = comments.Stack;
                // Executing the literal arguments in order pushes their values for the function to
                // consume.
                foreach(FunctionTree f in ft.arguments)
                    f.ex.Execute(os);
                ft.ex.Execute(os);
                object o=os.Pop();
                comments.bModified = true;
                comments.comments.Add($"S004: Generic-Const-Function replaced");
                return new FunctionTree(new ConstExOperator(o));
            }
            return ft;
        }
    }
}
