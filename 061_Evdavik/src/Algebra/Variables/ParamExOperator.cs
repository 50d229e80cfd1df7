/*
 * Function operator that reads a named parameter from the compile context during execution, and
 * writes a _param_ member access during code generation.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Reflection.Emit;

using Evdavik.Algebra.Formatter;
using Evdavik.Compiler;
using Evdavik.Properties;
namespace Evdavik.Algebra.Variables {
	public class ParamExOperator:FuncExOperator{
		#region constructors
		public ParamExOperator(Arity f):base(f) {
		}
		#endregion
		#region overwritten methods
		public override void Dependencies(Stack<ExOperator> operands, DependencyList dependsFrom) {
			// The parameter name is the constant operand on top of the stack.
			dependsFrom.Add(((ConstExOperator)operands.Pop()).ToString(),"Parameter");
		}

		public override void Execute(OpStack operands) {

			// Pops the function's arguments plus one more; o[1] holds the parameter name.
			object[] o=operands.GetArguments(arity.pi.Length+1);
			CompileParam cp=operands.custom as CompileParam;
			// Execution needs a CompileParam in operands.custom. Without one, or for a name it
			// does not define, NotSupportedException is thrown.
			if(cp==null)
				throw new NotSupportedException(string.Format("Param is not supported in uncompiled mode. Trying to Access Parameter {0}.",o[1]));
			object val;
			if(!cp.Params.TryGetValue(o[1].ToString(), out val)) {
				throw new NotSupportedException(string.Format("Parameter {0} is not defined",o[1]));
			}
			operands.Push(val);

		}

		public static IStandardCasing ParameterStandardCasing { get; set; }
		public override string ToCodeString(Evdavik.Compiler.CodeGeneratorArguments cga) {
			ConstExOperator name=(ConstExOperator)cga.stack.Pop();
			// A name rate gives _param_.rate, or the casing corrected by ParameterStandardCasing
			// when that is set.
			if(ParameterStandardCasing == null)
				return string.Format("_param_.{0}",name);
			else
				return "_param_."+ParameterStandardCasing.CorrectCasing(name.ToString());
		}
		#endregion
	}
}
