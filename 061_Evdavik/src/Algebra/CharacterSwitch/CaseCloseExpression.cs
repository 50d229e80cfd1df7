/*
 * Closing-brace case that makes the ExpressionTreeBuilder close the open Expression group when its
 * sign, ')' by default, is met.
 */
using Evdavik.Algebra;
using Evdavik.Algebra.Parsing;

namespace Evdavik.Algebra.CharacterSwitch {
	public class CaseCloseExpression : CaseBrace {
		#region Constructors

		public CaseCloseExpression(char sign) : base(sign) {
		}

		public CaseCloseExpression() : this(')') {
		}

		#endregion

		#region IParseStringOperation Members

		override public bool Parse(ExpressionTreeBuilder stl) {
			// Always reports success, so no other case is tried for this character.
			stl.CloseExpression<Expression>(1);

			return true;
		}

		#endregion
	}
}
