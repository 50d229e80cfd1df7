/*
 * Named, predefined one-dimensional array of doubles whose length is fixed at construction. Values
 * are read and written only through the index indexer.
 */
using System;
using System.Diagnostics;
using System.Linq;

using Evdavik.Algebra.Formatter;
using Evdavik.Compiler;
namespace Evdavik.Algebra.Variables {
	/// <summary>
	/// A named one-dimensional array of double values.
	/// </summary>
	[DebuggerDisplay("ArrayValue {VariableName} {VariableType} {VariableRank}")]
	public class ArrayValue : IVariable, IVariableDefinition
    {
		#region Constructors
		public ArrayValue(string name, int length) {
			m_name=name;
			// Every element starts at 0.
			temp=new double[length];
		}


		#endregion
		#region IVariableDefinition Members

		public bool IsPredefined() {
			return true;
		}

		#endregion
		#region IVariable Members
		public bool IsConstant<T>(out T constantvalue) {
			constantvalue=default(T);
			return false;
		}

		public bool IsChangeless() {
			return false;
		}
		public string ToCodeName(LanguageFormatter language) {
			return this.VariableName;
		}
		public IAttributed Attributes {
			get {
				return null;
			}
		}
		#endregion
		#region private Members
		protected readonly double[] temp;
		protected readonly string m_name;
		#endregion
		#region properties and methods
		public override string ToString() {
			// A variable a holding 1 and 2.5 prints a=1,2.5, with the numbers in the current
			// culture.
			return m_name+"="+this.ValueToString(null);
		}
		public string ValueToString(object custom) {
			return string.Join(",",temp.Select(x=>x.ToString()));
		}

		public int[] DimensionLength {
			get {
				return new int[]{temp.Length};
			}
		}
		public object this[int[] indexes, object custom] {
			get {
				// Only the first index is used, and an out-of-range index throws.
				return temp[indexes[0]];
			}
			set {
				// The value must be a boxed double; unboxing any other type, such as int, throws
				// InvalidCastException.
				temp[indexes[0]] = (double)value;
			}
		}
		#endregion
		#region IVariable inherited
		public object this[object custom] {
			get {
				// There is no single value without an index, so both accessors throw.
				throw new NotSupportedException();
			}
			set {
				throw new NotSupportedException();
			}
		}

		public string VariableName {
			get {
				return m_name;
			}
		}

		public int VariableRank {
			get {
				return 1;
			}
		}

		public Type VariableType {
			get {
				return typeof(double);
			}
		}

		#endregion
	}
}
