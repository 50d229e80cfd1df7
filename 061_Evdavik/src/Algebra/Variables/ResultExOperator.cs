/*
 * Final operator of an execution: it pops the last value from the stack, converts it to the
 * requested type and keeps it in Result.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Reflection.Emit;
using Evdavik.Algebra.Formatter;
using Evdavik.Compiler.Reflection;
using Evdavik.Compiler;
namespace Evdavik.Algebra.Variables {
	public class ResultExOperator : ExOperator {
		protected readonly Type m_requested;
		protected object m_result;

		#region Constructors
		public ResultExOperator(Type requested) {
			m_requested=requested;
			m_result=null;
		}
		#endregion
		#region overwritten methods

		public override void Dependencies(Stack<ExOperator> operands, DependencyList dependsFrom) {

		}
		public override void Execute(OpStack operands) {
			object o=operands.Pop();
            
			// A double meant for an int must be whole. IEEERemainder(3.0,1) is 0 and passes, while
			// 2.5 leaves 0.5 and throws instead of being rounded.
			if(o != null && o.GetType()==typeof(double) && m_requested==typeof(int) && Math.IEEERemainder((double)o, 1d) !=0d)
				throw new InvalidCastException(string.Format("{0} cannot be converted to integer",o));
			m_result=TypeConversion(o,m_requested, string.Empty);
		}
		public override void ToExpression(OpStack operands) {
			throw new NotImplementedException("this operator is not necessary for Expressions");
		}

		public override StackUse StackUse() {
			// Consumes one value and pushes none.
			return new StackUse(1, 0);
		}

		public virtual int StackLength() {
			return 0;
		}
		public override string ToCodeString(CodeGeneratorArguments args) {
			throw new NotImplementedException("ResultExOperator");
		}

		public override string ToString() {
			// Shows (nothing) before Execute has run or when the converted result is null.
			if(m_result == null) return "(nothing)";
			return m_result.ToString();
		}

		public object Result {
			get {
				return m_result;
			}
		}

		#endregion
	}
}
