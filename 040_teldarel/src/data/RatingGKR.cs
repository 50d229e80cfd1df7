/*
 * Wraps another rating function and shifts its rating by one step according to gkranstieg, using a
 * threshold of 0.02. A rise of 0.02 or more improves the rating by one, and a drop of 0.02 or more
 * worsens it. ToCodeString reproduces this after the wrapped code.
 */
namespace teldarel.data
{
	using Evdavik.Algebra.Formatter;
	using Evdavik.Compiler;
	using System.Collections.Generic;

	public class RatingGKR : RatingFunction
	{
		protected RatingFunction m_wrap;

		public RatingGKR(RatingKennzahl kennzahl, RatingFunction wrap)
			: base(kennzahl)
		{
			m_wrap = wrap;
		}

		public override Result Rating(double value, DeltaParam DeltaParam)
		{
			Result result = m_wrap.Rating(value, DeltaParam);
			if (DeltaParam != null)
			{
				// Example: a wrapped rating of 4.0 becomes 3.0 at 0.025, 5.0 at -0.03, and stays
				// 4.0 at 0.01. No clamping happens in this method.
				if (DeltaParam.gkranstieg >= 0.02)
				{
					result.rating--;
					return result;
				}
				else if (DeltaParam.gkranstieg <= -0.02)
					result.rating++;
			}
			return result;
		}

		public override void ToCodeString(CodeGeneratorArguments cga, List<string> lines, ref string wstring, bool WithDelta, bool smooth)
		{
			m_wrap.ToCodeString(cga, lines, ref wstring, WithDelta, smooth);

			if (WithDelta)
			{
				// Relies on temp still holding the current value from the wrapped code. The
				// emitted adjustment keeps r_ between 1 and 5.
				lines.Add(string.Format("temp -= {0};", cga.PrevPeriodCall.Call(new CSharpFormatter(), Member, -1, cga.CodeCalling.Convention(Member))));
				lines.Add(string.Format("if (temp >= 0.02) {{ r_{0} -= 1.0; if (r_{0}<1.0) r_{0}=1.0;}}", Member));
				lines.Add(string.Format("else if (temp <= -0.02) {{ r_{0} += 1.0; if (r_{0}>5.0) r_{0}=5.0;}}", Member));
			}
		}

		protected internal override string CompareString
		{
			get { return m_wrap.CompareString; }
		}

	}
}
