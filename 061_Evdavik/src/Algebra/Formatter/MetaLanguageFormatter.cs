/*
 * Writes expressions in the meta language. It adds an optional culture to display formatting,
 * short forms for two period functions, and bracketed index lists.
 */
using System.Globalization;
using System.Linq;
using System.Reflection;

using Evdavik.Algebra.VariableExOperators;

namespace Evdavik.Algebra.Formatter {
	/// <summary>
	/// An encoder for the lang Sinescript
	/// </summary>
	public class MetaLanguageFormatter : DisplayFormatter {
		public static IDType<Language> ID = (IDType<Language>)"ML";

		public override string Language {
			get {
				return ID.Name;
			}
		}

		private CultureInfo m_culture;

		public override CultureInfo CultureInfo {
			get {
				// Without a culture, the invariant culture from the base is used.
				return m_culture ?? base.CultureInfo;
			}
		}
		public MetaLanguageFormatter(CultureInfo culture = null) {
			m_culture = culture;
		}
		public override string FormatMethodCall(MethodInfo method, string[] args) {

			// IntPeriod and IntPlan become @t and @p whatever their arguments are.
			if(method.Name == "IntPeriod")
				return "@t";
			else if(method.Name == "IntPlan")
				return "@p";
			string listsep = ParserConstants?.delimiter.ToString() ?? ",";
			
			return string.Format("{0}({1})",method.Name,string.Join(listsep,args));
		}

		public override string FormatIndexedVariable(IVariable var, Evdavik.Compiler.CodeGeneratorArguments cga) {
			// A function operator on top of the stack is taken as an index list. It is popped with
			// its ParamCount arguments, which are filled from the end so they keep their order,
			// giving x[a,b]. Any other top goes to the base constant-offset handling.
			FuncExOperator index = cga.stack.Peek() as FuncExOperator;
			if(index != null) {
				cga.stack.Pop();
				string[] args = new string[index.ParamCount];
				for(int i = args.Length - 1; i >= 0; i--) {
					args[i] = cga.stack.Pop().ToCodeString(cga);
				}
				return string.Format("{0}[{1}]",this.FormatVariable(var,cga.CodeCalling),string.Join(ParserConstants?.delimiter.ToString()??",", args));
			}
			else
				return base.FormatIndexedVariable(var, cga);
		}
		

		
	}
}
