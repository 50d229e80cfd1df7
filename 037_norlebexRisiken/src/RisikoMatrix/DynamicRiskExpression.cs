/*
 * Compiles a caller-supplied C# lambda into an in-memory assembly and runs it to get a
 * Legende.AOResult for a plan year, plan parameters and SaniAnpassungen. GetExpressionResult adds
 * a trailing semicolon if one is missing and puts the text into the class template. It then
 * compiles the template with CodeDom, finds Evaluate by reflection and invokes it. Nothing is
 * cached, so each call compiles and loads a new assembly.
 */
using System;
using System.CodeDom.Compiler;
using System.IO;
using Microsoft.CSharp;
using teldarel.data;
using Evdavik.Aggr;
using Evdavik.Framework;

namespace norlebex.Risiken.RisikoMatrix
{
    /// <summary>
    /// Compiles and executes an expression string. The result is used to
    /// decide how to draw square of the Standard-Risiko Matrix.
    /// </summary>
    public static class DynamicRiskExpression
    {
        /// <summary>
        /// The placeholder follows "method =", so the inserted text must be an expression
        /// assignable to Func&lt;Planjahr, PlanParameter, SaniAnpassungen, AOResult&gt;, such as a
        /// three-parameter lambda. The template's using list decides which namespaces that
        /// expression can use unqualified. The expression can also call the AOPlanungsunsicherheit
        /// helper, which forwards to Legende.
        /// </summary>
        private const string CLASSTEMPLATE =
            @"
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using teldarel.data;
using Evdavik.Aggr;
using norlebex.Risiken;
using Evdavik.Fluctuation;
using Evdavik.Framework;

namespace DynamicExpressions
{
    public class DynamicExpression
    {
        public static norlebex.Risiken.Legende.AOResult Evaluate(Planjahr _planjahr, PlanParameter _planparameter, SaniAnpassungen _dreieck)
        {
            Func<Planjahr, PlanParameter, SaniAnpassungen, norlebex.Risiken.Legende.AOResult> method = ##SOURCECODE##
            return method(_planjahr, _planparameter, _dreieck);
        }

        //public static Tuple<double, double> Ergebnis(double wert){
        //    return new Tuple<double, double>(wert, double.NaN);
        //}

        //public static Tuple<double, double> Ergebnis(double wert, double ew){
        //    return new Tuple<double, double>(wert, ew);
        //}

        public static norlebex.Risiken.Legende.AOResult AOPlanungsunsicherheit(double position, double? normalSigma, SaniAnpassung dreieck, bool reverseNiveau){
               //double ew = 0.0;
               return Legende.AOPlanungsunsicherheit(position, normalSigma, dreieck,  reverseNiveau);

               //return Ergebnis(wert, ew);
        }
    }
}";

        public static Legende.AOResult GetExpressionResult(string expression, teldarel.data.Planjahr planjahr, teldarel.data.PlanParameter planparameter, Evdavik.Aggr.SaniAnpassungen dreieck)
        {
            // The semicolon is needed because the placeholder ends the assignment statement in the
            // template.
            var transformedExpression = TransformExpression(expression);
            
            var compiledResults = Compile(CLASSTEMPLATE.Replace("##SOURCECODE##", transformedExpression));

            return ExecuteCompiledExpression(compiledResults, planjahr, planparameter, dreieck);

        }

        private static Legende.AOResult ExecuteCompiledExpression(CompilerResults compiledResults,
            Planjahr planjahr, PlanParameter planparameter, SaniAnpassungen dreieck)
        {
            // The type and method names must match the namespace, class and method in
            // CLASSTEMPLATE. Null is the target because Evaluate is static. An exception thrown
            // inside the expression arrives wrapped in a TargetInvocationException.
            return (Legende.AOResult)compiledResults.CompiledAssembly.GetType("DynamicExpressions.DynamicExpression")
                .GetMethod("Evaluate").Invoke(null, new object[] { planjahr, planparameter, dreieck });

        }


        public static CompilerResults Compile(string sourceCode)
        {
            CSharpCodeProvider codeProvider = new CSharpCodeProvider();

            // GenerateInMemory lets the caller take the loaded assembly straight from
            // CompiledAssembly.
            var parameters = new CompilerParameters
            {
                GenerateInMemory = true,
                GenerateExecutable = false,
                IncludeDebugInformation = true
            };

            parameters.ReferencedAssemblies.Add("System.dll");
            parameters.ReferencedAssemblies.Add("System.Configuration.dll");
            parameters.ReferencedAssemblies.Add("System.Core.dll");
            parameters.ReferencedAssemblies.Add("System.Data.dll");
            parameters.ReferencedAssemblies.Add("netstandard.dll");
            // Application assemblies are resolved from the current AppDomain base directory, so
            // these DLLs must sit next to the running program; framework assemblies are given by
            // name only.
            parameters.ReferencedAssemblies.Add(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Evdavik.Aggr.dll"));
            parameters.ReferencedAssemblies.Add(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Evdavik.Central.dll"));
            parameters.ReferencedAssemblies.Add(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Evdavik.Algebra.dll"));
            parameters.ReferencedAssemblies.Add(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "norlebex.Risiken.dll"));
            parameters.ReferencedAssemblies.Add(Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
                "Evdavik.Fluctuation.dll"));
            parameters.ReferencedAssemblies.Add(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Evdavik.Framework.dll"));

            CompilerResults results = codeProvider.CompileAssemblyFromSource(parameters, new string[] {sourceCode});

            // HasErrors ignores warnings, but the loop writes every entry in the collection,
            // warnings included, one per line into the exception message.
            if (results.Errors.HasErrors)
            {
                var errors = new System.Text.StringBuilder();

                foreach (CompilerError error in results.Errors)
                {
                    errors.AppendLine($"Error ({error.ErrorNumber}): {error.ErrorText}");
                }

                throw new InvalidOperationException(errors.ToString());
            }

            return results;
        }

        public static string TransformExpression(string expression)
        {
            // Only a final semicolon is checked: "x => y" becomes "x => y;" and "x => y;" is left
            // unchanged. A null expression throws at EndsWith.
            if (expression.EndsWith(";"))
            {
                return expression;
            }

            return expression + ";";
        }
    }
}
