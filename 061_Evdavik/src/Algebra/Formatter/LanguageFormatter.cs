/*
 * Base of the output formatters: it turns the operators of an executed expression back into text
 * for one target language. The constructor fills a table from method to writer using a default
 * Vocabulary. FormatFunction uses that table to route infix operators, constant functions, unary
 * signs, if and pow to their special writers, and every other method to FormatMethodCall.
 * Subclasses supply the language name and the language-specific pieces.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Reflection;

namespace Evdavik.Algebra.Formatter {
	/// <summary>
	/// LanguageFormat  is for codegeneration, to to throught the result of the transcription process by  ExOperators
	/// <example>i.e. myresult=ResultString.ToCodeString(formatter);</example>
	/// <see cref="CompiledExpressionBuilder"/>
	/// The method Invoke(LanguageFormatter formatter) produces the representation of the operator in the given language
	/// </summary>
	public abstract class LanguageFormatter {
		/// <summary>
		/// Maps the MethodInfo of each overload to its writer; it is filled by Initialize.
		/// </summary>
		protected readonly encodeoperators encodeoperators;
		#region Properties
		public abstract string Language {
			get;
		}
		#endregion
		#region Constructors
		protected LanguageFormatter() {
			encodeoperators = new encodeoperators();
			Initialize(new Vocabulary());
		}
		#endregion

		public void Initialize(Vocabulary voc) {

			// The first registration for a method wins, because encodeoperators.Add skips methods
			// already present. ^ is left out of the infix group so that it is not written as an
			// infix operator; the pow entry below registers the DoublePow methods for FormatPow.
			encodeoperators.Add(from x in voc.InfixOperators
			where x.Name!="^"
			select x, (x, a, b, c) => x.InfixCodeString(a, b, c));
			encodeoperators.Add(voc.ConstFunctions, (x, a, b, c) => x.ConstantCodeString(a, b, c));
			encodeoperators.Add(Operator.MinusFunction, (x, a, b, c) => x.FormatUnaeryMinus(a[0]));
			encodeoperators.Add(Operator.PlusFunction,  (x, a, b, c) => x.FormatUnaeryPlus(a[0]));
			// These Function objects only carry the DoubleIf and DoublePow methods as keys, since
			// their writers ignore the function argument.
			encodeoperators.Add(new Function("if", 0, ValueOperators.Methods("DoubleIf"), Function.FunctionStyle.None), (x, a, b, c) => x.FormatIf(a));
			encodeoperators.Add(new Function("pow", 0, ValueOperators.Methods("DoublePow"), Function.FunctionStyle.None), (x, a, b, c) => x.FormatPow(a));
		}

		#region Formatting Constants, Operators, Functions and Variables
		public virtual CultureInfo CultureInfo {
			get {
				return CultureInfo.InvariantCulture;
			}
		}
		public virtual string FormatConstant(object constant) {
			return constant.ToString();
		}
		public abstract string FormatIf(string[] args);
		public abstract string FormatPow(string[] args);
		public string FormatFunction(string[] args, MethodInfo inf, FuncExOperator ex) {
			// A method with no registered writer yields null here and is then written as a plain
			// call.
			encodeoperator e = encodeoperators[inf];
			if(e != null){
				return e.Invoke(this, args, ex);
			}
			else {
				return FormatMethodCall(inf, args);
			}
		}

		public string InfixCodeString(string[] args, Function fn, FuncExOperator ex) {
			FnLangParam? param = null;
			if(fn.LangParam != null) {
				// The list is scanned in order, and the first entry for this language or for Any
				// wins. An Any entry placed before a language-specific one therefore hides it.
				foreach(FnLangParam p in fn.LangParam) {
					if(p.language == (IDType<Language>)this.Language) {
						param = p;
						break;
					}
					else if(p.language == Formatter.Language.Any) {
						param = p;
						break;
					}
				}
			}
			string opname = param?.value ?? fn.Name;
			if(!string.IsNullOrEmpty(opname)) {
				// Word operators get spaces around them, so x, y and mod give (x mod y).
				if(char.IsLetter(opname[0])) //Operator == word, Affix
					return "(" + args[0] + " " + opname + " " + args[1] + ")";
				else {
					//VisualBasic does not accept "--"
					if(args[1].StartsWith("-")) {
						// A negative right operand is folded into the sign: x + -3 becomes (x-3)
						// and x - -3 becomes (x+3). This rewrites args[1] in the caller's array.
						if(opname == "+") {
							opname = "-";
							args[1] = args[1].Substring(1);
						}
						else if(opname == "-") {
							opname = "+";
							args[1] = args[1].Substring(1);

						}
					}
					return "(" + args[0] + opname + args[1] + ")";
				}
			}
			else
				return null;
			
			
		}
		public abstract string FormatUnaeryPlus(string value);
		public abstract string FormatUnaeryMinus(string value);

		public string ConstantCodeString(string[] args, Function fn, FuncExOperator ex) {
			
			if((IDType<Language>)this.Language == MetaLanguageFormatter.ID || fn.noprecompute) {
				/*dependent functions inside the vba libraries are not known by the formatter
				 * which formates to another language
				 * instead he writes a code call,that may be respected by the compiler
				 * if the compiler is able to find the proper ICompilable implementation
				 */
				return fn.Name;
			}
			else {
				// Otherwise the function is run now on a fresh stack, and its single result is
				// written in the formatter's culture; a function returning 3.5 yields 3.5.
				OpStack stack=new OpStack();
				ex.Execute(stack);
				return Convert.ToString(stack.Pop(), this.CultureInfo);
			}
		}

		public abstract string FormatMethodCall(MethodInfo method, string [] args);
		public abstract string FormatVariable(IVariable variable, Evdavik.Compiler.ICodeCalling calling);
		public virtual string FormatIndexedVariable(IVariable var, Evdavik.Compiler.CodeGeneratorArguments cga) {
			// The index must already be a constant operator on the code stack, and it is popped
			// before the variable is formatted.
			ConstExOperator index=cga.stack.Pop() as ConstExOperator;
			if(index==null)
				throw new NotSupportedException("nonconstant index");
			string best_variablename=this.FormatVariable(var,cga.CodeCalling);
			int i=(int)index.Constant;
			// Only zero or negative offsets are allowed. 0 gives the plain variable name; -1 gives
			// x_X[-1] in VB and x[-1] in ML.
			if(i==0)
				return best_variablename;
			else if(i >0)
				throw new NotSupportedException(string.Format("index of {0} > 0", best_variablename));
			else if((IDType<Language>)this.Language == CSharpFormatter.ID) {
				// C# registers the variable with the previous-period helper before asking that
				// helper for the call text.
				cga.PrevPeriodCall.Register(var.VariableName);

				return cga.PrevPeriodCall.Call(cga.language, var.VariableName, i, cga.CodeCalling.Convention(var));
			}
			else if((IDType<Language>)this.Language == VBasicFormatter.ID) {
				return string.Format("{0}_X[{1}]",best_variablename,i);
			}
			else if((IDType<Language>)this.Language == MetaLanguageFormatter.ID) {
				return string.Format("{0}[{1}]",best_variablename,i);
			}
			else
				throw new InvalidOperationException();
		}
		#endregion
	}
}
