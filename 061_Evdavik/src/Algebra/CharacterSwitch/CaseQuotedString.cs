namespace Evdavik.Algebra.CharacterSwitch {
	/// <summary>
	/// A class that adds a quoted stringcase to the switch build networt
	/// </summary>
	public class CaseQuotedString : IParseStringOperation {
		protected Quotes quotes;

		#region IParseStringOperation Members

		public char Sign {
			get {
				return quotes.opening;
			}
		}
		public bool SingleChar {
			get {
				return false;
			}
		}
		public CaseQuotedString(Quotes quote) {
			quotes = quote;
		}
		public bool Parse(ExpressionTreeBuilder stl) {
			// The quoted text is read through the closing quote and stored as a constant.
			Literal l=new ConstantOperand(stl.ItemCursor.ParseQuoted(quotes));
			// Marks the literal as string-only so it is not taken for a number or name.
			l.Style |= Literal.LiteralType.STRINGONLY;
			stl.AddLiteral(l);
			return true;
		}

		#endregion
	}
}
