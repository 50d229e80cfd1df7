/*
 * Defines a two-lag mean-reverting ARMA process in which YBar is an editable yearly input from
 * period -2, not a series computed from wybar, ay and m. DrawSampleX and the formula code apply
 * all six coefficient terms at every period with no period check. Periods 0 and 1 therefore read
 * Y, YBar and ε at periods -1 and -2, which must already hold values. InitializeSample supplies ε
 * at period -1 from the parameter of that name.
 */
using System;
using Evdavik.Services;
using Evdavik.Destiny;

namespace Evdavik.TimeSeries
{
	/// <summary>
	/// ARMA: Auto-Regressive Moving average
	/// </summary>
	[YProcessAttribute("ARMA11Short", "ARMA(1;1) Mean Reversion")]
	public class RFARMA21__ : RFYProcess
	{

		public override void Initialize()
		{
			ILocalizeString loc = Central.Instance.Translator();
			this.label = loc["RF.ARMA21MRShort"];
			this.ID = "ARMA11Short";
			this.Parameters.Add(
				new RFParameter
				{
					name="YBar",
					labelhtml=Sequences.Index(Sequences.Bar("Y"),"t"),
					periodicity = ParamPeriodicity.Yearly,
					EditablePeriods = editable.all,
					StartPeriod = -2
				}
			);
			this.Parameters.AddEW2Neg("Y");
			RFParameter a0 = this.Parameters.AddNamed("a0",Sequences.Index("a","0"));
			RFParameter a1 = this.Parameters.AddNamed("a1",Sequences.Index("a","1"));
			RFParameter a2 = this.Parameters.AddNamed("a2",Sequences.Index("a","2"));
			RFParameter a3 = this.Parameters.AddNamed("a3",Sequences.Index("a","3"));
			RFParameter a4 = this.Parameters.AddNamed("a4",Sequences.Index("a","4"));
			RFParameter a5 = this.Parameters.AddNamed("a5",Sequences.Index("a","5"));
			this.Parameters.AddNamed("epsilon",Sequences.Index(Sequences.Symbol("epsilon"),"-1"));

			this.Formula.Html = Sequences.ToLine(
				Sequences.YEq() +
				Sequences.Plus(a0.labelhtml) +
				Sequences.Mal(a1.labelhtml) +
				Sequences.Plus(Sequences.Index("Y",@"t-1")) +
				Sequences.Mal(a2.labelhtml) +
				Sequences.Plus(Sequences.Index("Y",@"t-2")) +
				Sequences.Mal(a3.labelhtml) +
				"(" + Sequences.Index(Sequences.Bar("Y"),@"t-1") + @"-" + Sequences.Index("Y","t-1") + Sequences.Plus(")") +
				Sequences.Mal(a4.labelhtml) +
				Sequences.Plus(Sequences.Index(Sequences.Symbol("epsilon"),"t-1")) +
				Sequences.Mal(a5.labelhtml) +
				"(" + Sequences.Index(Sequences.Bar("Y"),@"t-2") + @"-" + Sequences.Index("Y","t-2") + Sequences.Plus(")") +
				Sequences.Epsilont()
				);
		}

		public override void InitializeSample(RFProcessArg arg, IDispensation sample)
		{
			base.InitializeSample(arg, sample);
			// Writes the entered ε value into period -1 after the base setup, so the a4·ε_{t-1}
			// term at period 0 uses it.
			sample[-1, arg.RandomIndex["epsilon"]] = arg.param["epsilon"];
		}

		public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
		{
			// Example: a0 0, a1 0.5, Y_{t-1} 4, a2 0.2, Y_{t-2} 3, a3 0.1, YBar_{t-1} 6, a4 0, a5
			// 0.1, YBar_{t-2} 5 and ε_t 0 give 2 + 0.6 + 0.2 + 0.2 = 3.0.
			arg[sample,"Y"]=arg.param["a0"]
				+arg.param["a1"]*arg[sample, "Y",-1]
				+arg.param["a2"]*arg[sample, "Y",-2]
				+arg.param["a3"]*((double)arg.param["YBar",sample.Period-1,ParamType.Double]-arg[sample, "Y",-1])
				+arg.param["a4"]*arg[sample, "epsilon",-1]
				+arg.param["a5"]*((double)arg.param["YBar",sample.Period-2,ParamType.Double]-arg[sample, "Y",-2])
				+arg[sample, "epsilon"];
		}
		public override void CreateFormula(FormulaCoder fc)
		{
			fc.Declare("@Y=$a0+$a1*@Y[-1]+ "+
				"$a2*@Y[-2] + "+
				"$a3*(@YBar[-1] - @Y[-1]) + " +
				"$a4 * @epsilon[-1] + "+
				"$a5 * (@YBar[-2] - @Y[-2]) + "+
				"@epsilon");
		}
	}
}
