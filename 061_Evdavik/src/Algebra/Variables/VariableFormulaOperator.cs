/*
 * Variable operator backed by a formula template. It either runs the template's executable on the
 * same stack or embeds the template's lambda in an expression tree.
 */
using System;
using System.Linq.Expressions;
using System.Reflection.Emit;

using Evdavik.Algebra;
using Evdavik.Algebra.Formatter;
using Evdavik.Algebra.VariableExOperators;
using Evdavik.Compiler;
using Evdavik.Compiler.Reflection;
using Evdavik.Properties.Templates;
using Evdavik.Properties;

namespace Evdavik.Algebra.Variables {
	public class VariableFormulaOperator : VariableExOperator {
		protected readonly PropertyFormulaTemplate pvt;
		#region Constructors
		public VariableFormulaOperator(IVariable var, Type requested) : base(var,requested) {
			// The variable must be a PropertyVariable whose template is a PropertyFormulaTemplate,
			// otherwise the cast throws.
			pvt=(PropertyFormulaTemplate)((PropertyVariable)var).Template;
		}
		#endregion
		#region Overwritten Methods
		public override void Execute(OpStack operands) {
			pvt.Executable.RunFastSkipLast(operands);
		}

		public override void ToExpression(OpStack operands) {
			// The lambda is invoked with operands.custom as its argument, so custom must hold an
			// Expression.
			operands.Push(Expression.Invoke(Expression.Constant(pvt.Executable.TypedLambda),(Expression)operands.custom));
		}
		public override VariableExOperator ReAssign(IVariable newvariable) {
			// Keeps the requested type, and the new variable must also carry a
			// PropertyFormulaTemplate.
			return new VariableFormulaOperator(newvariable,m_requested);
		}

		#endregion
	}
}
