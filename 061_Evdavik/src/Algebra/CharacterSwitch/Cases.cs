/*
 * Character-keyed parse handlers: each class implements IParseStringOperation with the Sign it is
 * registered under and a SingleChar flag. Its Parse reads the builder's ItemCursor, takes text and
 * either appends a ConstantOperand or opens a sub-expression on the ExpressionTreeBuilder.
 * Identifier and number handlers share static scanning helpers from CaseAnyAlpha and
 * BaseCaseNumber, which count characters with Preview before taking them with ParseItem. A handler
 * that cannot match either throws or returns false, depending on the class.
 */
using System;
using Evdavik.Algebra.Parsing;
using System.Globalization;

namespace Evdavik.Algebra.CharacterSwitch
{
	#region CaseAny

	/// <summary>
	/// Standard handler for any char
	/// </summary>
	[System.Diagnostics.DebuggerDisplay("{Sign}")]
	public class CaseAny : IParseStringOperation
	{
		public char Sign { get; }
		public bool SingleChar => false;

		public CaseAny(char sign)
		{
			Sign = sign;
		}

		/// <summary>
		/// Takes the run of characters up to the next separator. When the cursor already stands on
		/// a separator that run is empty, so the single current character is added instead with a
		/// count of 1, and the method never reports failure.
		/// </summary>
		public bool Parse(ExpressionTreeBuilder stl)
		{
			string str = stl.ItemCursor.ParseAnyNonSeparator();
			if (!string.IsNullOrEmpty(str))
			{
				stl.AddLiteral(new ConstantOperand(str));
				return true;
			}
			str = stl.ItemCursor.Preview(0).ToString();
			stl.AddLiteral(1, new ConstantOperand(str));
			return true;
		}
	}
	#endregion

	#region CaseAnyAlpha
	/// <summary>
	/// Handler for identifiers and alphabetic functions
	/// </summary>
	[System.Diagnostics.DebuggerDisplay("{Sign}")]
	public class CaseAnyAlpha : IParseStringOperation
	{
		public char Sign { get; }
		public bool SingleChar => false;

		public CaseAnyAlpha(char sign)
		{
			Sign = sign;
		}

		/// <summary>
		/// Override point for the character set of an identifier; the base accepts letters, digits
		/// and the characters _, # and @.
		/// </summary>
		virtual protected string ParseItem(IItemCursor cursor)
		{
			return ParseAnyLetterOrDigitOrOther(cursor, "_#@");
		}

		/// <summary>
		/// An empty scan means the current character fits no identifier, which is reported as a
		/// syntax error rather than by returning false.
		/// </summary>
		public bool Parse(ExpressionTreeBuilder stl)
		{
			string str = ParseItem(stl.ItemCursor);
			if (str != string.Empty)
			{
				stl.AddLiteral(new ConstantOperand(str));
				return true;
			}
			throw new CalcException(CalcResult.cr_syntax);
		}

		/// <summary>
		/// Counts characters with Preview until IsSeparator holds for one, then takes exactly that
		/// many with ParseItem; a separator at offset 0 gives i = 0.
		/// </summary>
		public static string ParseAnyNonSeparator(IItemCursor sep)
		{
			int i = 0;
			for (; !sep.IsSeparator(sep.Preview(i)); i++) ;
			return sep.ParseItem(i);
		}

		/// <summary>
		/// Alternates letter/digit runs with runs of characters from other until a pass finds none
		/// of the latter. Example with other "_#@" on "a_b1# x": the scan stops at 1, '_' moves i
		/// to 2, the next pass scans "b1" to 4, '#' moves i to 5, and the last pass meets a space,
		/// so "a_b1#" is taken.
		/// </summary>
		public static string ParseAnyLetterOrDigitOrOther(IItemCursor sep, string other)
		{
			int i = 0; // there might be no prefix
			bool found;
			do
			{
				i = sep.ScanAnyLetterOrDigit(i);
				found = false;
				while (other.IndexOf(sep.Preview(i)) >= 0) { i++; found = true; }
			}
			while (found);
			return sep.ParseItem(i);
		}

		/// <summary>
		/// Same alternation, but the runs use ScanAnyLetter, so a digit ends the item unless other
		/// lists it.
		/// </summary>
		public static string ParseAnyLetterOrOther(IItemCursor sep, string other)
		{
			int i = 0; // there might be no prefix
			bool found;
			do
			{
				i = sep.ScanAnyLetter(i);
				found = false;
				while (other.IndexOf(sep.Preview(i)) >= 0) { i++; found = true; }
			}
			while (found);
			return sep.ParseItem(i);
		}
	}

	/// <summary>
	/// Identifier handler whose items hold letters and underscores only, so a digit ends the item.
	/// </summary>
	public class CaseAnyAlphaNoDigit : CaseAnyAlpha
	{
		public CaseAnyAlphaNoDigit(char sign) : base(sign) { }

		protected override string ParseItem(IItemCursor cursor) =>
			ParseAnyLetterOrOther(cursor, "_");
	}

	#endregion

	#region CaseUniversal

	/// <summary>
	/// Universal handler. Only to be used on last position in parse cache.
	/// </summary>
	[System.Diagnostics.DebuggerDisplay("{Sign}")]
	public class CaseUniversal : CaseAnyAlpha, IParseStringOperation
	{
		public CaseUniversal()
			: base((char)0) // not used
		{ }

		/// <summary>
		/// The base Parse is not virtual, so this method hides it, and listing
		/// IParseStringOperation again on the class makes this version the one called through the
		/// interface. Letters and digits start an identifier-like item, any other character becomes
		/// a one-character literal, so it always returns true.
		/// </summary>
		public bool Parse(ExpressionTreeBuilder stl)
		{
			char c = stl.ItemCursor.Preview(0);
			if (char.IsLetterOrDigit(c))
			{
				stl.AddLiteral(new ConstantOperand(ParseAnyLetterOrDigitOrOther(stl.ItemCursor, "_#@")));
			}
			else
			{
				stl.AddLiteral(1, new ConstantOperand(c.ToString()));
			}
			return true;
		}
	}
	#endregion
	#region CaseDelimiter

	/// <summary>
	/// Mark list delimiter
	/// </summary>
	[System.Diagnostics.DebuggerDisplay("{Sign}")]
	public class CaseDelimiter : IParseStringOperation
	{
		public char Sign { get; }
		public bool SingleChar => true;

		public CaseDelimiter(char sign)
		{
			Sign = sign;
		}

		/// <summary>
		/// Adds the sign as a one-character literal styled as a list separator instead of an
		/// operand.
		/// </summary>
		public bool Parse(ExpressionTreeBuilder stl)
		{
			stl.AddLiteral(1, new ConstantOperand(Sign.ToString())
			{ Style = Literal.LiteralType.LISTSEPARATOR });
			return true;
		}
	}
	#endregion

	#region CaseIgnoreWhitespace
	/// <summary>
	/// Silently ignore whitespace
	/// </summary>
	public class CaseIgnoreWhitespace : IParseStringOperation
	{
		public char Sign { get; }
		public bool SingleChar => true;

		public CaseIgnoreWhitespace(char sign)
		{
			Sign = sign;
		}

		public bool Parse(ExpressionTreeBuilder stl)
		{
			stl.Skip(1);
			return true;
		}
	}
	#endregion


	#region CaseNumber
	/// <summary>
	/// Number handler
	/// </summary>
	public class BaseCaseNumber
	{
		protected readonly NumberFormatInfo nfi;
		const char PlusSign = '+';
		const char MinusSign = '-';
		private char DigitSign => nfi.NumberDecimalSeparator[0];
		const char ExponentSign = 'E';
		protected BaseCaseNumber(NumberFormatInfo nfi)
		{
			this.nfi = nfi;
		}
		/// <summary>
		/// Scans digits, at most one decimal separator taken from nfi, and an exponent that counts
		/// only if a digit follows E, E+ or E-. Example "3.5e-2x": digits to 1, '.' to 2 with
		/// Float, digits to 3, then 'e' with '-' and digit '2' sets k = 2 and i = 5 with Exponent,
		/// digits to 6, the loop ends and "3.5e-2" is taken. The assignment at the exponent drops
		/// the Float flag; Number is ORed in at the end.
		/// </summary>
		public string ParseNumber(IItemCursor sep, out Literal.LiteralType style)
		{
			style = Literal.LiteralType.NONE;
			int i = 0;
			while (true)
			{
				i = sep.ScanAnyDigit(i);
				char c = sep.Preview(i);
				if (style == Literal.LiteralType.Exponent)
				{
					break;
				}
				else if (c == DigitSign && style != Literal.LiteralType.Float)
				{
					i++;
					style |= Literal.LiteralType.Float;
				}
				else if (char.ToUpper(c) == ExponentSign)
				{
					int k = 1;
					char c1 = sep.Preview(i + 1);
					if (c1 == PlusSign || c1 == MinusSign)
						++k;
					if (char.IsDigit(sep.Preview(i + k)))
					{
						i += k;
						style = Literal.LiteralType.Exponent;
					}
					else
						break;
				}
				else
					break;
			}
			style |= Literal.LiteralType.Number;
			// A lone separator such as "." followed by no digit gives i = 1 with Float, which is
			// no number, so null is returned and nothing is taken with ParseItem.
			if (i == 1 && style.HasFlag(Literal.LiteralType.Float))
				return null;
			return sep.ParseItem(i);
		}
		/// <summary>
		/// Marks a result whose style equals Float and whose text ends in '.', e.g. "12.", as
		/// Ordinal instead.
		/// </summary>
		public string ParseOrdinalNumber(IItemCursor sep, out Literal.LiteralType style)
		{
			var str = ParseNumber(sep, out style);
			if (str != null)
			{
				if (style == Literal.LiteralType.Float)
					if (str[str.Length - 1] == '.')
						style = Literal.LiteralType.Ordinal;

			}
			return str;
		}
	}
	[System.Diagnostics.DebuggerDisplay("{Sign}")]
	public class CaseNumber : BaseCaseNumber, IParseStringOperation
	{
		public char Sign { get; }
		public bool SingleChar => true;
		public CaseNumber(char digit, NumberFormatInfo nfi) : base(nfi) => Sign = digit;

		/// <summary>
		/// An empty result on this sign throws, while CaseNumberFragment returns false in the same
		/// case.
		/// </summary>
		public bool Parse(ExpressionTreeBuilder stl)
		{
			string str = ParseNumber(stl.ItemCursor, out var k);
			if (string.IsNullOrEmpty(str))
				throw new InvalidOperationException();
			stl.AddLiteral(new ConstantOperand(str)
			{ Style = Literal.LiteralType.OPERAND | k, NumberFormatInfo = nfi });
			return true;
		}

	}

	/// <summary>
	/// Number handler
	/// </summary>
	[System.Diagnostics.DebuggerDisplay("{Sign}")]
	public class CaseNumberFragment : BaseCaseNumber, IParseStringOperation
	{
		public char Sign { get; }
		public bool SingleChar => false;

		public CaseNumberFragment(char digit, NumberFormatInfo nfi) : base(nfi) => Sign = digit;

		/// <summary>
		/// Reports no match with false instead of throwing, e.g. for a lone decimal separator.
		/// </summary>
		public bool Parse(ExpressionTreeBuilder stl)
		{
			string str = ParseNumber(stl.ItemCursor, out var k);
			if (string.IsNullOrEmpty(str))
				return false;
			stl.AddLiteral(new ConstantOperand(str)
			{ Style = Literal.LiteralType.OPERAND | k, NumberFormatInfo = nfi });
			return true;
		}
	}
	[System.Diagnostics.DebuggerDisplay("{Sign}")]
	public class CaseIntNumber : BaseCaseNumber, IParseStringOperation
	{
		public char Sign { get; }
		public bool SingleChar => true;
		public CaseIntNumber(char digit, NumberFormatInfo nfi) : base(nfi) => Sign = digit;

		public bool Parse(ExpressionTreeBuilder stl)
		{
			string str = stl.ItemCursor.ParseAnyDigit();
			if (string.IsNullOrEmpty(str))
				throw new InvalidOperationException();
			stl.AddLiteral(new ConstantOperand(str)
			{ Style = Literal.LiteralType.OPERAND | Literal.LiteralType.Number, NumberFormatInfo = nfi });
			return true;

		}
	}
	[System.Diagnostics.DebuggerDisplay("{Sign}")]
	public class CaseIntOrOrdinalNumber : BaseCaseNumber, IParseStringOperation
	{
		public char Sign { get; }
		public bool SingleChar => true;
		public CaseIntOrOrdinalNumber(char digit, NumberFormatInfo nfi) : base(nfi) => Sign = digit;

		/// <summary>
		/// A '.' right after the digits is consumed but kept out of the literal text and adds the
		/// Ordinal flag: "3." yields "3" with Number and Ordinal.
		/// </summary>
		public bool Parse(ExpressionTreeBuilder stl)
		{
			string str = stl.ItemCursor.ParseAnyDigit();
			if (string.IsNullOrEmpty(str))
				throw new InvalidOperationException();
			var c = new ConstantOperand(str)
			{ Style = Literal.LiteralType.OPERAND | Literal.LiteralType.Number, NumberFormatInfo = nfi };
			if (stl.ItemCursor.Preview(0) == '.')
			{
				stl.ItemCursor.ParseItem(1);
				c.Style |= Literal.LiteralType.Ordinal;
			}
			stl.AddLiteral(c);
			return true;

		}
	}
	#endregion

	#region CaseBrace

	/// <summary>
	/// Base function of every handling of brace
	/// </summary>
	public abstract class CaseBrace : IParseStringOperation
	{
		public char Sign { get; }
		public bool SingleChar => true;

		protected CaseBrace(char sign)
		{
			Sign = sign;
		}

		public abstract bool Parse(ExpressionTreeBuilder stl);
	}
	public class CaseOpenExpression : CaseBrace
	{
		public CaseOpenExpression(char sign) : base(sign)
		{ }
		public CaseOpenExpression() : this('(')
		{ }

		/// <summary>
		/// Opens a new Expression on the builder for the one brace character; '(' is the default
		/// sign.
		/// </summary>
		public override bool Parse(ExpressionTreeBuilder stl)
		{
			stl.OpenExpression(1, new Expression());
			return true;
		}
	}
	#endregion
}
