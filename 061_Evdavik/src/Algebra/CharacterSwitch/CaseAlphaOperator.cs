using System;
using System.Diagnostics;
namespace Evdavik.Algebra.CharacterSwitch {
	/// <summary>
	/// Create an operator case for the CharacterSwitch for the ExpressionTreeBuilder
	/// for pure alpha character operators where the next character must not be a separator.
	/// CaseAlphaOperator("increment",IncOperator,_style) causes on the inputstream "incrementabc" 
	/// the ExpressionTreeBuilder to throw an exception 
	/// becacause  'a' is not an operator nor a closing/opening brace.
	/// It also may not be applied in the middle of a character sequence: 
	/// 'wincrement' will cause an invalid 'w' token.
	/// </summary>
	/// <see cref="Evdavik.Algebra.ExpressionTreeBuilder"/>
	[DebuggerDisplay("{Operator}")]
	public class CaseAlphaOperator : CaseTerminatedOperator {
		private readonly Function fn;
		private readonly Literal.LiteralType m_style;

		#region Constructors
		public CaseAlphaOperator(string @operator, Function fn, Literal.LiteralType style)
			: base(@operator) {
			if (fn == null)
				throw new ArgumentNullException();
			this.fn = fn;
			this.m_style = style;
		}
		#endregion

		#region IParseStringOperation Members
		/// <summary>
		/// Adds an operator to the stack of the ExpressionTreeBuilder
		/// if the operator matches and the next character is a separator.
		/// </summary>
		/// <param name="stl">the ExpressionTreeBuilder that owns the switch</param>
		/// <returns>true if the operator was added</returns>
		public override bool Parse(ExpressionTreeBuilder stl) {
			IItemCursor inputstream = stl.ItemCursor;
			// Both checks must hold: the case-insensitive match and a separator right after it.
			// For "increment" the preview lands on offset 9, so "incrementabc" fails while
			// "increment(" matches.
			if (inputstream.MatchSequence(m_operator, StringComparison.OrdinalIgnoreCase) && inputstream.IsSeparator(inputstream.Preview(m_operator.Length))) {
				// The input advances only when the operator is accepted; on false the cursor is
				// untouched for other cases.
				stl.AddLiteral(m_operator.Length, new Operator(m_style, fn));
				return true;
			}
			else
				return false;
		}
		#endregion

	}
}
