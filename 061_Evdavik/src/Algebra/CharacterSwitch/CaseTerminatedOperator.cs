using System.Diagnostics;

namespace Evdavik.Algebra.CharacterSwitch {
	/// <summary>
	/// Base class for operator cases whose operator
	/// must be followed by a separator
	/// </summary>
	[DebuggerDisplay("{Operator}")]
	public abstract class CaseTerminatedOperator : IParseStringOperation {
		protected readonly string m_operator;

		#region IParseStringOperation Members

		/// <summary>
		/// Derived cases decide how the character after the operator is checked.
		/// </summary>
		public abstract bool Parse(ExpressionTreeBuilder stl);

		public char Sign {
			get {
				// The first character is the switch key; an empty operator string throws here.
				return m_operator[0];
			}
		}

		public string Operator {
			get {
				return m_operator;
			}
		}
		public bool SingleChar {
			get {
				return m_operator.Length == 1;
			}
		}
		protected CaseTerminatedOperator(string @operator) {
			m_operator = @operator;
		}
		#endregion
	}
}
