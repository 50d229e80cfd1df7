/*
 * Opening-bracket case that starts a new SubScript group in the ExpressionTreeBuilder when its
 * sign, '[' by default, is met; it always reports success.
 */
using Evdavik.Algebra;
using Evdavik.Algebra.Parsing;

namespace Evdavik.Algebra.CharacterSwitch {
	public class CaseOpenSubscript : CaseBrace {
		#region Constructors

		public CaseOpenSubscript(char sign) : base(sign) {
		}

		public CaseOpenSubscript() : this('[') {
		}

		#endregion

		#region IParseStringOperation Members

		override public bool Parse(ExpressionTreeBuilder stl) {
			stl.OpenExpression(1, new SubScript());
			return true;
		}

		#endregion
	}
}
