/*
 * Variant of ArrayVariableFunction that gives the base constructor a single placeholder signature
 * with one integer index, built by a static method that hides the inherited MethodArray field.
 */
using System;
using System.Reflection;

namespace Evdavik.Algebra.Variables
{
    public class MatrixVariableFunction : ArrayVariableFunction
    {
        public MatrixVariableFunction(IVariable var, FunctionStyle style=FunctionStyle.noprecompute) : base(var, MethodArray(), style)
        {
        }

        protected static double dummy2(int index)
        {
            throw new InvalidOperationException();
        }

        /// <summary>
        /// The inherited OverloadCheck still reads the base's MethodArray field, not this method's
        /// result.
        /// </summary>
        protected new static MethodInfo[] MethodArray()
        {
            return new[]
            {
                typeof(MatrixVariableFunction).GetMethod("dummy2", BindingFlags.Static | BindingFlags.NonPublic)
            };
        }

        public override string ToString()
        {
            return null;
        }


    }
}
