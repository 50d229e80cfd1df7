/*
 * Function named Assign with one placeholder signature of two doubles. After the base overload
 * check succeeds, it rewrites the operation stack: the function entry is removed, the operator
 * beneath it is wrapped in an OutputOperator, and an AssignOperator is pushed on top.
 */
using System;
using System.Reflection;

namespace Evdavik.Algebra.Variables
{
    public class AssignFunction : Function
    {

        public AssignFunction() : base("Assign", 0, MethodArray(), FunctionStyle.noprecompute)
        {
        }
        /// <summary>
        /// Only its signature is used for matching; it returns 0 if invoked.
        /// </summary>
        protected static double dummy(double source, double dest)
        {
            return 0;
        }

        protected static MethodInfo[] MethodArray()
        {
            return new MethodInfo[]
            {
                typeof(AssignFunction).GetMethod("dummy", BindingFlags.Static | BindingFlags.NonPublic)
            };
        }

        public override string ToString()
        {
            return null;
        }


        public override bool OverloadCheck(Type requested, Parameters param, bool precompute, OpStack operations)
        {
            if (base.OverloadCheck(requested, param, precompute, operations))
            {
                operations.Pop();  // remove function
                // The wrapped entry is pushed back before AssignOperator, so it stays directly
                // beneath it.
                OutputOperator a = new OutputOperator((ExOperator)operations.Pop());
                operations.Push(a);
                operations.Push(new AssignOperator());
                return true;
            }
            return false;
        }
    }
}
