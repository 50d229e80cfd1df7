/*
 * Writes constants, conditionals and powers as Visual Basic source, on top of CodeFormatter.
 */
using System;
using System.Globalization;

namespace Evdavik.Algebra.Formatter {
	/// <summary>
	/// Summary description for VBasicFormatter.
	/// </summary>
	public class VBasicFormatter : Formatter.CodeFormatter {
		public static IDType<Language> ID = (IDType<Language>)"VB";
		public override string Language {
			get {
				return ID.Name;
			}
		}

		public override string FormatConstant(object constant) {
			// Only value types are special-cased. NaN and the infinities map to Double or Single
			// members, and other doubles and floats use the formatter's culture. Bools and all
			// other values fall back to ToString.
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
						return dbl.ToString(CultureInfo.NumberFormat);
				}
				else if (constant is float) {
					float flt = (float)constant;
					if (float.IsNaN(flt))
						return "Single.NaN";
					else if (float.IsPositiveInfinity(flt))
						return "Single.PositiveInfinity";
					else if (float.IsNegativeInfinity(flt))
						return "Single.NegativeInfinity";
					else
						return flt.ToString(this.CultureInfo.NumberFormat);
				}
			}
			return constant.ToString();					
		}

		public override string  FormatIf(string[] args) {
			// iif takes the condition, the then-value and the else-value, giving iif(x>0,1,2).
			return string.Format("iif({0},{1},{2})",args[0],args[1],args[2]);
		}
		public override string  FormatPow(string[] args) {
			// Power uses the ^ operator, so a and b give (a^b).
			return string.Format("({0}^{1})",args[0],args[1]);
		}
	}
}
