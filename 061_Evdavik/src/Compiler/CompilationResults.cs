/*
 * Wraps a compiled assembly and looks up generated types in it by full name. The lookup returns
 * null when there is no assembly or no such type, and also when it throws, in which case the
 * exception is written to the console.
 */
using System;
using System.CodeDom.Compiler;
using System.Reflection;
using Microsoft.CSharp;
namespace Evdavik.Compiler
{
    public class CompilationResults
    {
        public readonly Assembly m_assembly;

        internal CompilationResults(CompilerResults cr)
        {
            m_assembly = cr.CompiledAssembly;
        }

        public Type GetType(string FullClassName)
        {
            try
            {
                return m_assembly?.GetType(FullClassName);
            }
            catch (Exception e)
            {
                Console.WriteLine("Error:  An exception occurred while executing the script: {0}", e);
            }
            return null;
        }
    }
}
