/*
 * Writes constants, conditionals and powers as C# source text, on top of the shared code
 * formatting in CodeFormatter.
 */
using System;
using System.Globalization;

namespace Evdavik.Algebra.Formatter {
	/// <summary>
	/// Summary description for CSharpFormatter.
	/// </summary>
	public class CSharpFormatter : Formatter.CodeFormatter {
		public static IDType<Language> ID = (IDType<Language>)"C#";
		public override string Language {
			get {
				return ID.Name;
			}
		}

		public override string  FormatConstant(object constant) {
			// Only value types are special-cased. NaN and the infinities become the named Double
			// or float members, other doubles get a d suffix, and bools become lower-case true or
			// false. Anything else falls back to ToString.
			if (constant.GetType().IsValueType) {
				//Special cases for floats and doubles
				if (constant is double) {
					double dbl = (double)constant;
					if (double.IsNaN(dbl))
						return "Double.NaN";
					else if (double.IsPositiveInfinity(dbl))
						return "Double.PositiveInfinity";
					else if (double.IsNegativeInfinity(dbl))
						return "Double.NegativeInfinity";
					else
						return dbl.ToString(CultureInfo.NumberFormat) + "d";
				}
				else if (constant is float) {
					float flt = (float)constant;
					if (float.IsNaN(flt))
						return "float.NaN";
					else if (float.IsPositiveInfinity(flt))
						return "float.PositiveInfinity";
					else if (float.IsNegativeInfinity(flt))
						return "float.NegativeInfinity";
					else
						return flt.ToString(this.CultureInfo.NumberFormat);
				}
				else if(constant is bool) {
					return constant.ToString().ToLower();
				}
			}
			return constant.ToString();					
		}
		public override string  FormatIf(string[] args) {
			// args must hold the condition, the then-value and the else-value. For example, x>0, 1
			// and 2 give (x>0?1:2).
			return string.Format("({0}?{1}:{2})",args[0],args[1],args[2]);
		}
		public override string FormatPow(string[] args) {
				// Power is written as a call, so a and b give Math.Pow(a,b).
				return string.Format("Math.Pow({0},{1})",args[0],args[1]);
		}
		
	}
}
