/*
 * Defines ARMA(1;1) with mean reversion: Y_t = a0 + a1·Y_{t-1} + a3·(YBar_{t-1} − Y_{t-1}) +
 * a4·ε_{t-1} + ε_t, with YBar supplied by RFA3. The same terms appear in four places: the display
 * formula, the LocalParam draw, DrawSampleX and the formula code. A change to the model has to be
 * made in all four to keep them in step.
 */
using System;
using Evdavik.Services;

using Evdavik.Destiny;

namespace Evdavik.TimeSeries
{
	[YProcessAttribute("ARMA11","ARMA(1;1)")]
	public class RFARMA11 : RFA3
	{
		public override void Initialize()
		{
			this.label = Central.Instance.Translator()["RF.ARMA11"];
			this.ID = "ARMA11";
			string strybart = Sequences.YBar(this);
			this.Parameters.AddEW1Neg("Y");
			var a1 = this.Parameters.AddNamed("a1",Sequences.Index("a","1"));
			var a3 = this.Parameters.AddNamed("a3",Sequences.Index("a","3"));
			var a0 = this.Parameters.AddNamed("a0",Sequences.Index("a","0"));
			var a4 = this.Parameters.AddNamed("a4",Sequences.Index("a","4"));
			// Registers ε labelled as its period -1 value, which is the lag the a4 term reads at
			// period 0.
			this.Parameters.AddNamed("epsilon",Sequences.Index(Sequences.Symbol("epsilon"),"-1"));
			this.Parameters.Add(RFYProcess.TParam);

			this.Formula.Html = 
				"<line>"+
								Sequences.YtEq() +
								Sequences.Plus(a0.labelhtml) +
								Sequences.Mal(a1.labelhtml) +
								Sequences.Plus(Sequences.Index("Y",@"t-1")) +
								Sequences.Mal(a3.labelhtml) +
								"(" + Sequences.Index(Sequences.Bar("Y"),@"t-1") + @"-" + Sequences.Index("Y","t-1") + Sequences.Plus(")") +
								Sequences.Mal(a4.labelhtml) +
								Sequences.Plus(Sequences.Index(Sequences.Symbol("epsilon"),"t-1")) +
								Sequences.Epsilont()+
				"</line>"+
								Sequences.ToLine(strybart);
		}
		private class LocalParam : A3LocalParam
		{
			private readonly double a0, a1, a3, a4;
			public LocalParam(RFProcessArg arg) : base(arg)
			{
				this.a0 = arg.param["a0"];
				this.a1=arg.param["a1"];
				this.a3=arg.param["a3"];
				this.a4=arg.param["a4"];
			}
			public override void DrawSample(IDispensation disp)
			{
				// Example: a0 1, a1 0.5, Y_{t-1} 4, a3 0.2, YBar_{t-1} 5, a4 0.3, ε_{t-1} 2 and
				// ε_t 0 give 1 + 2 + 0.2 + 0.6 = 3.8.
				disp[Y]= a0 + a1*disp[disp.Period-1,Y] + a3*(YBar[disp.Period-1]-disp[disp.Period-1,Y]) + a4*disp[disp.Period-1,epsilon] + disp[epsilon];
			}
		}

		public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
		{
			return new LocalParam(arg);
		}

		public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
		{
			RFA3.DrawSampleYBar(arg, sample);
			arg[sample, "Y"] = arg.param["a0"] +
				arg.param["a1"] * arg[sample, "Y", -1] +
				arg.param["a3"] * (arg[sample, "YBar", -1] - arg[sample, "Y", -1]) + 
				arg.param["a4"]*arg[sample, "epsilon", -1]+
				arg[sample, "epsilon"];
		}
		public override void CreateFormula(FormulaCoder fc)
		{
			RFA3.CreateFormulaYBar(fc);
			fc.Declare("@Y=$a0+$a1*@Y[-1]+ $a3*(@YBar[-1] - @Y[-1]) + $a4 * @epsilon[-1] +  @epsilon");
		}

	}
}
