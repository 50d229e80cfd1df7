/*
 * Indexed variable operator whose value comes from running a formula template's executable on the
 * operand stack.
 */
using System;
using System.Linq.Expressions;

using System.Reflection.Emit;
using System.Runtime.CompilerServices;

using Evdavik.General;
using Evdavik.Properties;
using Evdavik.Algebra.Formatter;
using Evdavik.Properties.Templates;
using Evdavik.Compiler;
namespace Evdavik.Algebra.Variables {
	public class IndexedVariableFormulaOperator : IndexedVariableExOperator {
		protected Executable exe;
		protected readonly PropertyFormulaTemplate pvt;
		#region Constructors
		public IndexedVariableFormulaOperator(IVariable var, Type requested) : base(var,requested) {
			// The variable must be a PropertyVariable whose template is a PropertyFormulaTemplate,
			// otherwise the cast throws.
			pvt=(PropertyFormulaTemplate)((PropertyVariable)var).Template;
		}
		#endregion
		#region Methodtoverwrite
		public override void Execute(OpStack operands) {
			// exe is set only by Optimize, so Optimize must run before Execute.
			exe.RunFastSkipLast(operands);
		}

		public void Optimize() {
			exe=pvt.Executable;
		}
		#endregion
	}
}
