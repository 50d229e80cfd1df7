/*
 * Wraps another rating function and moves its result by one step according to ekqanstieg. A rise
 * of 0.04 or more lowers the rating, and a fall of 0.04 or more raises it. ToCodeString emits the
 * wrapped code followed by the same adjustment as generated code.
 */
namespace teldarel.data
{
	using Evdavik.Algebra.Formatter;
	using Evdavik.Compiler;
	using System.Collections.Generic;

	public class RatingEKQ : RatingFunction
	{
		protected readonly RatingFunction m_wrap;

		public RatingEKQ(RatingKennzahl kennzahl, RatingFunction wrap)
			: base(kennzahl)
		{
			m_wrap = wrap;
		}

		public override Result Rating(double value, DeltaParam DeltaParam)
		{
			Result result = m_wrap.Rating(value, DeltaParam);
			if (DeltaParam != null)
			{
				// Example: a wrapped rating of 3.0 becomes 2.0 at 0.05, 4.0 at -0.05, and stays
				// 3.0 at 0.03. Here the result is not clamped.
				if (DeltaParam.ekqanstieg >= 0.04)
				{
					result.rating--;
					return result;
				}
				else if (DeltaParam.ekqanstieg <= -0.04)
					result.rating++;
			}
			return result;
		}

		public override void ToCodeString(CodeGeneratorArguments cga, List<string> lines, ref string wstring, bool WithDelta, bool smooth)
		{
			m_wrap.ToCodeString(cga, lines, ref wstring, WithDelta, smooth);

			if (WithDelta)
			{
				// Must follow the wrapped lines, which leave the current value in temp. This line
				// turns temp into the change since the previous period. The generated adjustment
				// clamps r_ to the range 1 to 5.
				lines.Add(string.Format("temp -= {0};", cga.PrevPeriodCall.Call(new CSharpFormatter(), Member, -1, cga.CodeCalling.Convention(Member))));
				lines.Add(string.Format("if (temp >= 0.04) {{ r_{0} -= 1.0; if (r_{0}<1.0) r_{0}=1.0;}}", Member));
				lines.Add(string.Format("else if (temp <= -0.04) {{ r_{0} += 1.0; if (r_{0}>5.0) r_{0}=5.0;}}", Member));
			}
		}

		protected internal override string CompareString
		{
			get { return m_wrap.CompareString; }
		}
	}
}
