/*
 * Defines the AR(1) process Y_t = a1·Y_{t-1} + a3·(YBar_{t-1} − Y_{t-1}) + ε_t, where the a3 term
 * pulls Y toward the YBar series from RFA3. AR1LocalParam draws with coefficients read once and
 * takes YBar from the precomputed array. DrawSampleX instead writes the sample's YBar first and
 * then computes Y through the parameter set.
 */
using System;
using Evdavik.Services;
using Evdavik.Destiny;

namespace Evdavik.TimeSeries
{
	[YProcessAttribute("AR1","AR(1)")]
	public class RFAR1 : RFA3
	{

		protected class AR1LocalParam : A3LocalParam
		{
			protected readonly double a1,a3;
			public AR1LocalParam(RFProcessArg arg) : base(arg)
			{
				this.a1 = arg.param["a1"];
				this.a3 = arg.param["a3"];
			}
			public override void DrawSample(IDispensation disp)
			{
				// Example: a1 0.8, a3 0.1, Y_{t-1} 10, YBar_{t-1} 12 and ε_t 0.5 give 8 + 0.2 +
				// 0.5 = 8.7.
				disp[Y] = a1*disp[disp.Period-1,Y] + a3*(YBar[disp.Period-1]-disp[disp.Period-1,Y]) + disp[epsilon];
			}
		}


		public override void Initialize()
		{
			this.label = Central.Instance.Translator()["RF.AR1"];
			this.ID = "AR1";
			string strybart = Sequences.YBar(this);
			this.Parameters.AddEW1Neg("Y");
			var a1 = this.Parameters.AddNamed("a1",Sequences.Index("a","1"));
			var a3 = this.Parameters.AddNamed("a3",Sequences.Index("a","3"));
			this.Parameters.Add(RFYProcess.TParam);

			this.Formula.Html = Sequences.ToLine(
				Sequences.YtEq()+
				Sequences.Mal(a1.labelhtml)+
				Sequences.Plus(Sequences.Index("Y",@"t-1"))+
				Sequences.Mal(a3.labelhtml)+
				"("+Sequences.Index(Sequences.Bar("Y"),@"t-1")+@"-"+Sequences.Index("Y",@"t-1")+Sequences.Plus(")")+
				Sequences.Epsilont()
				) + Sequences.ToLine(strybart);
		}

		public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
		{
			return (this == null) ? null : new AR1LocalParam(arg);
		}

		public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
		{
			// YBar for the current period is written first, although Y itself only uses the lagged
			// YBar.
			RFA3.DrawSampleYBar(arg, sample);
			arg[sample, "Y"] = arg.param["a1"] * arg[sample, "Y", -1] + 
				arg.param["a3"] * (arg[sample, "YBar", -1] - arg[sample, "Y", -1]) +
				arg[sample, "epsilon"];
		}

		public override void CreateFormula(FormulaCoder fc)
		{
			RFA3.CreateFormulaYBar(fc);
			fc.Declare("@Y=$a1*@Y[-1]+ $a3*(@YBar[-1] - @Y[-1]) + @epsilon");
		}
	}

}
