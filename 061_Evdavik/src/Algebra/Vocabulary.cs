/*
 * Holds an expression language's vocabulary: parser constants, a number format and three function
 * caches for word operators, symbol operators and functions, and builds from them a
 * CharacterParseCache that maps characters to parse handlers. The constructor sets the constants
 * first and then the three caches. Every builder and every Add call goes through OnModified, which
 * drops the cached cpc and raises Modified, so the next CharacterParseCache call rebuilds it.
 * FunctionsFromClass turns public static methods of a type into Function entries grouped by name,
 * and TreeIteratorExtension adds a depth-first, pre-order walk over any tree given a children
 * function.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using System.Text;
using System.Globalization;
using System.Reflection;
using Evdavik.Algebra.CharacterSwitch;
using Evdavik.Algebra.Formatter;
using LinqExpression = System.Linq.Expressions.Expression;

namespace Evdavik.Algebra
{
	public class Vocabulary
	{
		protected internal FunctionCache AlphaOperators;
		protected internal FunctionCache SpecialOperators;
		protected internal FunctionCache FunctionOperators;
		protected internal Parserconstants parserconstants;
		/// <summary>
		/// Lazily built parse cache; null means it is rebuilt on the next CharacterParseCache call.
		/// </summary>
		protected CharacterParseCache cpc;
		/// <summary>
		/// Read only while cpc is rebuilt, for the number handlers and their decimal separator;
		/// setting it does not call OnModified.
		/// </summary>
		public NumberFormatInfo NumberFormatInfo { get; set; } = NumberFormatInfo.InvariantInfo;

		/// <summary>
		/// These are virtual calls, so an override in a derived class runs before that class's
		/// constructor body and cannot rely on fields it sets.
		/// </summary>
		public Vocabulary()
		{
			SetParserConstants();
			CreateAlphaOperators();
			CreateSpecialOperators();
			CreateFunctionOperators();
		}

		/// <summary>
		/// Clearing cpc is what keeps the parse cache in step with the vocabulary; Modified is
		/// raised after the clear.
		/// </summary>
		protected virtual void OnModified()
		{
			cpc = null;
			Modified?.Invoke(this);
		}

		/// <summary>
		/// CharacterParseCache reads namedelimiter, stringdelimiter and delimiter from these
		/// constants.
		/// </summary>
		protected virtual void SetParserConstants()
		{
			parserconstants = new Parserconstants {
				whitespace = " \t\r\n",
				comment_char = '#',
				delimiter = ';',
				stringdelimiter = new Quotes { opening = '"', closing = '"', escape = '\\' },
				namedelimiter = new Quotes { opening = '{', closing = '}', escape = '\\' },
				maxline = 0,
				separators = ";()[]{}",
				plusminus = "+-",
				unallowedchars = "*-+/=!><^@"
			};
			OnModified();
		}

		/// <summary>
		/// Starts from the public static Math methods whose return and parameter types are string,
		/// bool, double or int, then adds named constants flagged isconst and an if whose
		/// expression form is a LINQ Condition.
		/// </summary>
		protected virtual void CreateFunctionOperators()
		{
			FunctionOperators = new FunctionCache();
			FunctionOperators.Add(FunctionsFromClass(typeof(System.Math)));
			FunctionOperators.Add(new Function("pi", 0,
				ValueOperators.Methods(nameof(ValueOperators.DoublePi)),
				Function.FunctionStyle.isconst,
				"Math.PI", "Math.PI"));
			FunctionOperators.Add(new Function("nan", 0,
				ValueOperators.Methods(nameof(ValueOperators.DoubleNaN)),
				Function.FunctionStyle.isconst,
				"Double.NaN", "Double.NaN"));
			FunctionOperators.Add(new Function("PositiveInfinity", 0,
				ValueOperators.Methods(nameof(ValueOperators.DoublePositiveInfinity)),
				Function.FunctionStyle.isconst,
				"Double.PositiveInfinity", "Double.PositiveInfinity"));
			FunctionOperators.Add(new Function("NegativeInfinity", 0,
				ValueOperators.Methods(nameof(ValueOperators.DoubleNegativeInfinity)),
				Function.FunctionStyle.isconst,
				"Double.NegativeInfinity", "Double.NegativeInfinity"));

			FunctionOperators.Add(new Function("true", 0,
				ValueOperators.Methods(nameof(ValueOperators.BoolTrue)),
				Function.FunctionStyle.isconst,
				"true", "true"));
			FunctionOperators.Add(new Function("false", 0,
				ValueOperators.Methods(nameof(ValueOperators.BoolFalse)),
				Function.FunctionStyle.isconst,
				"false", "false"));

			FunctionOperators.Add(new Function("if", 0,
				ValueOperators.Methods(nameof(ValueOperators.DoubleIf)),
				Function.FunctionStyle.None,
				new Arity.ExpressionCreator(LinqExpression.Condition)));

			OnModified();
		}

		/// <summary>
		/// Word operators; each carries its C# spelling through FnLangParam for CSharpFormatter,
		/// e.g. and as &amp;&amp;.
		/// </summary>
		protected virtual void CreateAlphaOperators()
		{
			AlphaOperators = new FunctionCache(new[] {
				new Function("and", 5,
					ValueOperators.Methods(nameof(ValueOperators.BoolAnd)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.AndAlso),
					new FnLangParam(CSharpFormatter.ID, "&&"),
					"and"),
				new Function("or", 6,
					ValueOperators.Methods(nameof(ValueOperators.BoolOr)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.OrElse),
					new FnLangParam(CSharpFormatter.ID, "||"),
					"or"),
				new Function("not", 0,
					ValueOperators.Methods(nameof(ValueOperators.BoolNot)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.Not),
					new FnLangParam(CSharpFormatter.ID, "!"),
					"not"),
				new Function("xor", 6,
					ValueOperators.Methods(nameof(ValueOperators.BoolXor)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.ExclusiveOr),
					new FnLangParam(CSharpFormatter.ID, "^"),
					"xor"),
				new Function("mod", 2,
					ValueOperators.Methods(nameof(ValueOperators.IntMod)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.Modulo),
					new FnLangParam(CSharpFormatter.ID, "%"),
					"mod")
			});
			OnModified();
		}

		/// <summary>
		/// Symbol operators; the arithmetic ones list int and double implementations, and != with
		/// &lt;&gt;, as well as == with =, share the same methods, LINQ node and trailing name.
		/// </summary>
		protected virtual void CreateSpecialOperators()
		{
			SpecialOperators = new FunctionCache(new[] {
				new Function("^",1,
					ValueOperators.Methods(nameof(ValueOperators.DoublePow)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.Power),
					(string)null,
					"^"),
				new Function("+",3,
					ValueOperators.Methods(nameof(ValueOperators.IntAdd),nameof(ValueOperators.DoubleAdd)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.Add),
					"+"),
				new Function("-",3,
					ValueOperators.Methods(nameof(ValueOperators.IntSub),nameof(ValueOperators.DoubleSub)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.Subtract),
					"-"),
				new Function("*",2,
					ValueOperators.Methods(nameof(ValueOperators.IntMul),nameof(ValueOperators.DoubleMul)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.Multiply),
					"*"),
				new Function("/",2,
					ValueOperators.Methods(nameof(ValueOperators.IntDiv),nameof(ValueOperators.DoubleDiv)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.Divide),
					"/"),
				new Function(">=",4,
					ValueOperators.Methods(nameof(ValueOperators.IntGreaterOrEqual),nameof(ValueOperators.DoubleGreaterOrEqual)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.GreaterThanOrEqual),
					">="),
				new Function("<=",4,
					ValueOperators.Methods(nameof(ValueOperators.IntLessOrEqual),nameof(ValueOperators.DoubleLessOrEqual)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.LessThanOrEqual),
					"<="),
				new Function("!=",4,
					ValueOperators.Methods(nameof(ValueOperators.IntUnequal),nameof(ValueOperators.DoubleUnequal),nameof(ValueOperators.BoolUnequal)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.NotEqual),
					new FnLangParam(CSharpFormatter.ID, "!="),
					"<>"),
				new Function("<>",4,
					ValueOperators.Methods(nameof(ValueOperators.IntUnequal),nameof(ValueOperators.DoubleUnequal),nameof(ValueOperators.BoolUnequal)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.NotEqual),
					new FnLangParam(CSharpFormatter.ID, "!="),
					"<>"),
				new Function("==",4,
					ValueOperators.Methods(nameof(ValueOperators.IntEqual), nameof(ValueOperators.DoubleEqual), nameof(ValueOperators.BoolEqual)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.Equal),
					new FnLangParam(CSharpFormatter.ID, "=="),
					"="),
				new Function(">",4,
					ValueOperators.Methods(nameof(ValueOperators.IntGreater),nameof(ValueOperators.DoubleGreater)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.GreaterThan),
					">"),
				new Function("<",4,
					ValueOperators.Methods(nameof(ValueOperators.IntLess),nameof(ValueOperators.DoubleLess)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.LessThan),
					"<"),
				new Function("=",4,
					ValueOperators.Methods(nameof(ValueOperators.IntEqual),nameof(ValueOperators.DoubleEqual),nameof(ValueOperators.BoolEqual)),
					Function.FunctionStyle.infix,
					new Arity.ExpressionCreator(LinqExpression.Equal),
					new FnLangParam(CSharpFormatter.ID, "=="),
					"=")
			});
			OnModified();
		}

		public IEnumerable<Function> Functions
			=> FunctionOperators.Functions;

		/// <summary>
		/// Union yields each operator once, dropping duplicates by Function equality.
		/// </summary>
		public IEnumerable<Function> Operators
			=> AlphaOperators.Functions.Union(SpecialOperators.Functions);

		public IEnumerable<Function> InfixOperators
			=> Operators.Where(x => x.infix);

		public IEnumerable<Function> ConstFunctions
			=> Functions.Where(x => x.isconst);

		/// <summary>
		/// Both add methods go through OnModified so a parse cache built earlier is discarded.
		/// </summary>
		public void AddFunctions(IEnumerable<Function> fn)
		{
			FunctionOperators.Add(fn);
			OnModified();
		}

		public void AddFunction(Function fn)
		{
			FunctionOperators.Add(fn);
			OnModified();
		}

		public delegate void ModifiedHandler(Vocabulary sender);
		public event ModifiedHandler Modified;

		/// <summary>
		/// Public static methods are grouped by name in a case-insensitive dictionary, so overloads
		/// and names differing only in case become one Function. A generic method is closed once
		/// over each return type; MakeGenericMethod throws ArgumentException when the type breaks a
		/// constraint or the method needs another number of type arguments, and that candidate is
		/// skipped.
		/// </summary>
		public static Function[] FunctionsFromClass(Type type, Type[] returntypes, Type[] parametertypes)
		{
			Dictionary<string, Function> list = new Dictionary<string, Function>(StringComparer.InvariantCultureIgnoreCase);
			MethodInfo[] infos = type.GetMethods(BindingFlags.Static | BindingFlags.Public);
			for (int i = 0; i < infos.Length; i++)
			{
				if (infos[i].IsGenericMethod)
				{
					foreach (Type ret in returntypes)
					{
						try
						{
							CreateFunction(infos[i].MakeGenericMethod(ret), list, returntypes, parametertypes);
						}
						catch (ArgumentException) { }
					}
				}
				else
				{
					CreateFunction(infos[i], list, returntypes, parametertypes);
				}
			}
			return list.Values.ToArray();
		}

		/// <summary>
		/// Each function contributes its prototypes joined by newlines, followed by one more
		/// newline.
		/// </summary>
		public string FunctionList()
		{
			StringBuilder sb = new StringBuilder();
			foreach (Function fn in FunctionOperators.Functions)
			{
				sb.Append(string.Join("\n", fn.Prototypes()) + "\n");
			}
			return sb.ToString();
		}

		/// <summary>
		/// Accepts a method only if its return type and all parameter types are in the lists, so a
		/// parameterless method passes on its return type alone. Example with Math: Max(int,int)
		/// and Max(double,double) both pass and the second is added to the first's Function, while
		/// Max(decimal,decimal) is rejected. Returns whether the method was accepted.
		/// </summary>
		protected static bool CreateFunction(MethodInfo mi, Dictionary<string, Function> list, Type[] returntypes, Type[] parametertypes)
		{
			bool ret = returntypes.Contains(mi.ReturnType) && mi.GetParameters().All(x => parametertypes.Contains(x.ParameterType));
			if (ret)
			{
				if (list.ContainsKey(mi.Name))
				{
					list[mi.Name].AddFunction(mi);
					return ret;
				}
				list.Add(mi.Name, new Function(mi.Name, 0, mi, Function.FunctionStyle.None));
			}
			return ret;
		}

		/// <summary>
		/// The same four types limit both return and parameter types.
		/// </summary>
		public static Function[] FunctionsFromClass(Type type)
		{
			Type[] types = new Type[] { typeof(string), typeof(bool), typeof(double), typeof(int) };
			return FunctionsFromClass(type, types, types);
		}

		/// <summary>
		/// Looks only in FunctionOperators, not in the operator caches.
		/// </summary>
		public bool HasFunction(string item)
			=> FunctionOperators.FindFunction(item) != null;

		/// <summary>
		/// Registration order: braces, the number fragment on the decimal separator, operators,
		/// functions, quoted names and strings and the list delimiter, then codes 1 to 127 are
		/// filled in, and CaseUniversal is added last.
		/// </summary>
		public virtual CharacterParseCache CharacterParseCache()
		{
			if (cpc == null)
			{
				cpc = new CharacterParseCache();
				cpc.Add(new CaseOpenExpression());
				cpc.Add(new CaseCloseExpression());
				cpc.Add(new CaseOpenSubscript());
				cpc.Add(new CaseCloseSubscript());
				cpc.Add(new CaseNumberFragment(NumberFormatInfo.NumberDecimalSeparator[0], NumberFormatInfo));

				if (AlphaOperators != null)
					cpc.AddRange(AlphaOperators.ToParseStringOperation(Literal.LiteralType.OPERATOR | Literal.LiteralType.PUREOPERATOR, false));
				if (SpecialOperators != null)
					cpc.AddRange(SpecialOperators.ToParseStringOperation(Literal.LiteralType.OPERATOR | Literal.LiteralType.PUREOPERATOR, false));
				if (FunctionOperators != null)
					cpc.AddRange(FunctionOperators.ToParseStringOperation(Literal.LiteralType.OPERAND | Literal.LiteralType.PUREFUNCTION, true));

				cpc.Add(new CaseQuotedName(parserconstants.namedelimiter, FunctionOperators));
				cpc.Add(new CaseQuotedString(parserconstants.stringdelimiter));

				cpc.Add(new CaseDelimiter(parserconstants.delimiter));

				// Digits always get CaseNumber and whitespace the skipper; any other character
				// gets CaseAnyAlpha or CaseAny only if cpc[c] has no handler or a handler that is
				// not SingleChar, e.g. one whose handler is the non-SingleChar CaseNumberFragment.
				for (int i = 1; i < 128; i++)
				{
					char c = (char)i;
					if (char.IsDigit(c))
						cpc.Add(new CaseNumber(c, NumberFormatInfo));
					else if (char.IsWhiteSpace(c))
						cpc.Add(new CaseIgnoreWhitespace(c));
					else if (cpc[c] == null || !cpc[c].SingleChar)
						cpc.Add(char.IsLetter(c) ? (IParseStringOperation)new CaseAnyAlpha(c) : new CaseAny(c));
				}
				cpc.AddUniversal(new CaseUniversal());
			}

			return cpc;
		}
	}

	public static class TreeIteratorExtension
	{
		/// <summary>
		/// Pre-order depth-first walk: m_count steps from yielding the root to starting the root's
		/// children. After that, each step first tries to descend into the current element's
		/// children, pushing the sibling iterator, and otherwise advances that iterator, popping
		/// exhausted levels. Example for A with children B and C, and B with child D: A, B, D, C,
		/// then false once the stack is empty.
		/// </summary>
		public class Enumerator<T> : IEnumerator<T>, IEnumerable<T>
		{
			private readonly Stack<IEnumerator<T>> m_stack;
			private readonly T m_root;
			private IEnumerator<T> m_currentIteration;
			private int m_count;
			private T m_element;
			private readonly Func<T, IEnumerable<T>> childs;

			public Enumerator(T root, Func<T, IEnumerable<T>> childs)
			{
				m_root = root;
				m_stack = new Stack<IEnumerator<T>>();
				// Only this constructor checks childs; the non-generic SelectTree wraps its
				// delegate in a lambda, so a null there fails only when the walk first asks for
				// children.
				this.childs = childs ?? throw new ArgumentNullException();
			}
			/// <summary>
			/// m_element is left as it was; the next MoveNext starts again at the root.
			/// </summary>
			public void Reset()
			{
				m_stack.Clear();
				m_currentIteration = null;
				m_count = 0;
			}
			public T Current => m_element;
			object IEnumerator.Current => m_element;

			public bool MoveNext()
			{
				switch (m_count)
				{
					case 0:
						m_element = m_root;
						m_count++;
						return true;
					case 1:
						m_currentIteration = childs(m_root).GetEnumerator();
						m_count++;
						if (m_currentIteration.MoveNext())
						{
							m_element = m_currentIteration.Current;
							return true;
						}
						return false;

				}
				IEnumerator<T> enumerator = childs(m_element).GetEnumerator();
				if (enumerator.MoveNext())
				{
					m_stack.Push(m_currentIteration);
					m_currentIteration = enumerator;
					m_element = m_currentIteration.Current;
					return true;
				}
				while (!m_currentIteration.MoveNext())
				{
					if (m_stack.Count == 0)
						return false;
					m_currentIteration = m_stack.Pop();
				}
				m_element = m_currentIteration.Current;
				return true;
			}

			public void Dispose() { }
			/// <summary>
			/// Returns this instance without Reset, so enumerating the same result again continues
			/// from where the previous walk stopped.
			/// </summary>
			public IEnumerator<T> GetEnumerator() => this;
			IEnumerator IEnumerable.GetEnumerator() => this;
		}
		public static IEnumerable<T> SelectTree<T>(this T root, Func<T, IEnumerable<T>> childs)
			=> new Enumerator<T>(root, childs);
		/// <summary>
		/// Cast&lt;T&gt; throws InvalidCastException when a child is not a T.
		/// </summary>
		public static IEnumerable<T> SelectTree<T>(this T root, Func<T, IEnumerable> childs)
			=> new Enumerator<T>(root, x => childs(x).Cast<T>());
	}
}
