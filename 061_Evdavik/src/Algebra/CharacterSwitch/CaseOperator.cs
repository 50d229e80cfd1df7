using System;
using System.Diagnostics;
namespace Evdavik.Algebra.CharacterSwitch {
	/// <summary>
	/// A class that adds an operator case to the switch build networt
	/// </summary>
	[DebuggerDisplay("{Operator}")]
	public class CaseOperator : IParseStringOperation {
		private readonly string m_operator;
		private readonly Function fn;
		private readonly Literal.LiteralType m_style;

		#region IParseStringOperation Members

		public char Sign {
			get {
				// The first character is the switch key; an empty operator string throws here.
				return m_operator[0];
			}
		}
		public bool SingleChar {
			get {
				return m_operator.Length == 1;
			}
		}

		public string Operator {
			get {
				return m_operator;
			}
		}
		public CaseOperator(string @operator, Function fn, Literal.LiteralType style) {
			this.m_operator = @operator;
			if (fn == null)
				throw new ArgumentNullException();
			this.fn = fn;
			this.m_style = style;
		}
		/// <summary>
		/// Adds an operator literal to the expressiontreebuilder
		/// </summary>
		/// <param name="stl"></param>
		/// <returns></returns>
		public bool Parse(ExpressionTreeBuilder stl) {
			// Matching ignores case, so "AND" and "and" both yield the same operator, and no
			// separator is required after it.
			if (stl.ItemCursor.MatchSequence(m_operator, StringComparison.OrdinalIgnoreCase)) {
				// Consumes exactly the operator's length from the input before adding the operator
				// literal.
				stl.AddLiteral(m_operator.Length, new Operator(m_style, fn));
				return true;
			}
			else
				return false;
		}

		#endregion

	}
}
