/*
 * Variable whose values live in a member of each object in an array: an index picks the object,
 * and the ValueMember reads or writes that member on it. When no index is given, the
 * PredefinedIntValue supplies one from the custom context. The variable reports itself as
 * predefined, never constant or changeless, and has no attributes.
 */
using System;
using System.Diagnostics;
using Evdavik.Algebra.Formatter;
using Evdavik.Compiler;

namespace Evdavik.Algebra.Variables {
	///<summary>
	/// wraps a field,propery or method with return type defined on a wrapped object
	/// And an integer property providing a default index. 
	/// </summary>
	[DebuggerDisplay("ArrayObjectValue {VariableName} {VariableType} {VariableRank}")]
	public class ArrayObjectValue : IVariable, IVariableDefinition {

        protected readonly PredefinedIntValue m_default;
        protected readonly ValueMember m_var;
        /// <summary>
        /// Element i is the object whose member gives the variable's value at index i.
        /// </summary>
        protected readonly object[] m_object;
		#region Constructors
		public ArrayObjectValue(ValueMember m, object[] o, PredefinedIntValue defaultindex) {
            m_var = m;
            m_object = o;
			m_default=defaultindex;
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

		public string ToCodeString(LanguageFormatter language,ICodeCalling cc) {
			return language.FormatVariable(this,cc);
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
		#region properties and indexers
		public string ValueToString(object custom) {
			object val=this[custom];
			// A null member value is shown as an empty string.
			if(val==null)
				return string.Empty;
			else
				return val.ToString();
		}
		public object this[int[] indexes, object custom] {
			get {
				// With no indexes the default index is used. Otherwise only the first index
				// counts: {2} reads the member of m_object[2], and any further indexes are
				// ignored.
				if(indexes.Length==0) 
					return this[custom];
				return m_var.GetValue(m_object[indexes[0]]);
			}
			set {
				if(indexes.Length==0) 
					this[custom]=value;
				else
					m_var.SetValue(m_object[indexes[0]],value);
			}
		}
		public int[] DimensionLength {
			get {
				// The array holds one entry for each dimension of the rank.
				int[] sizes = new int[m_object.Rank];
				// Since m_object is an object[], this loop yields a single entry, the array
				// length.
				for(int i = 0; i < m_object.Rank; i++) {
					sizes[i] = m_object.GetLength(i);
				}
				return sizes;
			}
		}

		/// <summary>
		/// Method form of the two-argument indexer, following the same rules.
		/// </summary>
		public object get_ArrayValue(int[] indexes,object custom) {
			if(indexes.Length==0) 
				return this[custom];
			return m_var.GetValue(m_object[indexes[0]]);
		}
		public void set_ArrayValue(int[] indexes, object custom,object value) {
			if(indexes.Length==0) 
				this[custom]=value;
			else
				m_var.SetValue(m_object[indexes[0]],value);
		}

		public string VariableName {
			get {
				return m_var.name;
			}
		}
		public int VariableRank {
			get {
				// Always 1, because the backing store is a one-dimensional object array.
				return m_object.Rank;
			}
		}
		public Type VariableType {
			get {
				return m_var.type;
			}
		}
		public object this[object custom] {
			get {
				// The default index is unboxed with an int cast, so it must be a boxed int and
				// must lie within the array.
				return m_var.GetValue(m_object[(int)m_default[custom]]);
			}
			set {
				m_var.SetValue(m_object[(int)m_default[custom]],value);
			}
		}
		#endregion
	}
}
