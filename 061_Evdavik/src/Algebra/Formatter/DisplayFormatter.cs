/*
 * Base for human-readable output, where constants, conditionals, powers, calls and variables are
 * written in formula syntax instead of code. The optional ParserConstants supply the list
 * separator, the string delimiters and the name delimiters. When ParserConstants is null, a comma
 * is used as separator and strings and names are written bare.
 */
using System.Globalization;

namespace Evdavik.Algebra.Formatter {
	public abstract class DisplayFormatter : LanguageFormatter {
		/// <summary>
		/// This is for Output format. CSV and others various versions
		/// may require another List Separator
		/// <seealso cref="Evdavik.Algebra.Parserconstants"/>
		/// </summary>
		public Parserconstants ParserConstants { get; set; }
		

		public override string  FormatConstant(object constant) {
			// Strings are let into this branch so that they can be wrapped in delimiters. NaN and
			// the infinities are written by name, with no type prefix.
			if (constant.GetType().IsValueType || constant is string) {
				//Special cases for floats and doubles
				if (constant is double) {
					double dbl = (double)constant;
					if (double.IsNaN(dbl))
						return "NaN";
					else if (double.IsPositiveInfinity(dbl))
						return "PositiveInfinity";
					else if (double.IsNegativeInfinity(dbl))
						return "NegativeInfinity";
					else
						return dbl.ToString(CultureInfo.NumberFormat);
				}
				else if (constant is float) {
					float flt = (float)constant;
					if (float.IsNaN(flt))
						return "NaN";
					else if (float.IsPositiveInfinity(flt))
						return "PositiveInfinity";
					else if (float.IsNegativeInfinity(flt))
						return "NegativeInfinity";
					else
						return flt.ToString(this.CultureInfo.NumberFormat);
				}
				else if (constant is string) {
					// Without parser constants strings are written bare.
					if (this.ParserConstants != null) {
						//Constant strings in the result are enclosed by the string delimiters
						return string.Format("{0}{1}{2}", ParserConstants.stringdelimiter.opening, constant, ParserConstants.stringdelimiter.closing);
					}
				}
			}
			return constant.ToString();					
		}
		public override string  FormatIf(string[] args) {
			// With a ';' delimiter, args a, b and c give if(a;b;c).
			string listsep = ParserConstants?.delimiter.ToString() ?? ",";
			return string.Format("if({0}{3}{1}{3}{2})",args[0],args[1],args[2],listsep);
		}
		public override string FormatUnaeryMinus(string value) {
			return string.Format("-{0}",value);
		}

		public override string FormatUnaeryPlus(string value) {
			return string.Format("+{0}",value);
		}
		public override string FormatPow(string[] args) {
			// a and b give (a^b).
			return string.Format("({0}^{1})",args[0],args[1]);
		}

		public override string FormatMethodCall(System.Reflection.MethodInfo method, string[] args) {
			string listsep = ParserConstants?.delimiter.ToString() ?? ",";
			// Only the method name is written, never its declaring type, and the arguments are
			// joined with the list separator.
			return string.Format("{0}({1})",method.Name,string.Join(listsep,args));
		}

		public override string FormatVariable(IVariable variable, Evdavik.Compiler.ICodeCalling cc) {
			string varname = variable.ToCodeName(this);
			// A name that FunctionCache rejects as a variable name is wrapped in the name
			// delimiters, and the convention suffix goes after the closing delimiter. Without
			// ParserConstants the name stays bare.
			if (this.ParserConstants != null && !FunctionCache.IsValidVariableName(varname))
				return string.Format("{0}{1}{2}{3}", this.ParserConstants.namedelimiter.opening, varname, this.ParserConstants.namedelimiter.closing, cc.Convention(variable.VariableName));
			else
				return varname+cc.Convention(variable.VariableName);
			
		}
	}
}
