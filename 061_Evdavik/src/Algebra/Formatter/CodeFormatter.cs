/*
 * Shared formatting for code languages: parenthesized unary signs, method calls and variable
 * references.
 */
using System.Reflection;
using Evdavik.Compiler;

namespace Evdavik.Algebra.Formatter {
	/// <summary>
	/// Base class for formatting to variable code language. 
	/// </summary>
	public abstract class CodeFormatter : LanguageFormatter {
		public override string FormatUnaeryMinus(string value) {
			return string.Format("(-({0}))", value);
		}

		public override string FormatUnaeryPlus(string value) {
			return string.Format("+({0})", value);
		}

		public override string FormatMethodCall(MethodInfo method, string[] args) {
			string fnname;
			// Static methods are written with the reflected type's full name, so Math.Abs becomes
			// System.Math.Abs(x); instance methods use the bare name.
			if (method.IsStatic)
				fnname = method.ReflectedType.FullName + "." + method.Name;
			else
				fnname = method.Name;

			return string.Format("{0}({1})",fnname,string.Join(",",args));
		}

		public override string FormatVariable(IVariable variable, ICodeCalling calling) {
			// The text is the variable's code name followed by the suffix that the calling
			// convention returns for it.
			return variable.ToCodeName(this) + calling.Convention(variable);
		}

	}
}
