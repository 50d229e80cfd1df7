/*
 * Lookup table from reflected methods to formatter callbacks. Each encodeoperator binds one
 * Function to a writer, and encodeoperators stores that writer under the MethodInfo of every
 * overload of the Function.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
namespace Evdavik.Algebra.Formatter {
	public class encodeoperator {
		private readonly Function m_fn;
		private readonly Func<LanguageFormatter,string[],Function,FuncExOperator,string> m_code;
		
		public encodeoperator(Function fn, Func<LanguageFormatter,string[],Function,FuncExOperator,string> code) {
			m_fn=fn;
			m_code=code;
		}

		public string Invoke(LanguageFormatter formatter, string[] args,FuncExOperator ex) {
			// The stored Function is passed as the third argument, so one lambda can serve many
			// functions.
			return m_code(formatter, args, m_fn, ex);
		}
		
	}

	public class encodeoperators {
		private readonly Evdavik.Collections.NullableDictionary<MethodInfo, encodeoperator> dict;
		
		public encodeoperators() {
			dict=new Evdavik.Collections.NullableDictionary<MethodInfo, encodeoperator>();
		}

		public encodeoperator this[MethodInfo key] {
			get {
				return dict[key];
			}
		}
		public void Add(IEnumerable<Function>  operators, Func<LanguageFormatter,string[], Function, FuncExOperator,string> code) {
			foreach(Function fn in operators)
				Add(fn,code);
		}
		public void Add(Function o,  Func<LanguageFormatter,string[], Function, FuncExOperator,string> code) {
			foreach(Arity op in o.Overloads) {
				// A method that is already present keeps its first writer, and later registrations
				// for it are skipped without error.
				if(!dict.ContainsKey(op.mi))
					dict.Add(op.mi, new encodeoperator(o,code));
			}
		}
	}

}
