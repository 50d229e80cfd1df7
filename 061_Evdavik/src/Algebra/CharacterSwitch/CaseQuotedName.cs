/*
 * Reads a quoted name and adds a function operator if the FunctionCache knows that name, otherwise
 * a constant operand holding the name.
 */
using System;
namespace Evdavik.Algebra.CharacterSwitch {
	/// <summary>
	/// A class that adds a quoted name case to the switch build networt
	/// </summary>
	public class CaseQuotedName : CaseQuotedString, IParseStringOperation {
		private FunctionCache fc;
		#region Constructors
		public CaseQuotedName(Quotes quote, FunctionCache fc):base(quote) {
			if (fc == null)
				throw new ArgumentNullException("fc");
			this.fc = fc;

		}
		#endregion

		#region IParseStringOperation Members

		/// <summary>
		/// This hides the base Parse. Because the class lists IParseStringOperation again, calls
		/// through the interface reach this version, but a call through a CaseQuotedString
		/// reference runs the base one.
		/// </summary>
		public new bool Parse(ExpressionTreeBuilder stl) {
			string name = stl.ItemCursor.ParseQuoted(quotes);
			Function fn = fc.FindFunction(name);
			if(fn!=null)
				stl.AddLiteral(new Operator(Literal.LiteralType.OPERAND | Literal.LiteralType.PUREFUNCTION, fn));
			else
				stl.AddLiteral(new ConstantOperand(name));
			return true;
		}

		#endregion
	}
}
