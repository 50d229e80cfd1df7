/*
 * Closing-bracket case that makes the ExpressionTreeBuilder close the open SubScript group when
 * its sign, ']' by default, is met; it always reports success.
 */
using Evdavik.Algebra;
using Evdavik.Algebra.Parsing;

namespace Evdavik.Algebra.CharacterSwitch {
	public class CaseCloseSubscript : CaseBrace {
		#region Constructors

		public CaseCloseSubscript(char sign) : base(sign) {
		}

		public CaseCloseSubscript() : this(']') {
		}

		#endregion

		#region IParseStringOperation Members

		override public bool Parse(ExpressionTreeBuilder stl) {
			stl.CloseExpression<SubScript>(1);
			return true;
		}

		#endregion
	}
}
