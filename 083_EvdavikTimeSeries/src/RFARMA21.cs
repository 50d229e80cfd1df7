/*
 * Extends the mean-reverting ARMA(1;1) process with second-lag terms a2·Y_{t-2} and a5·(YBar_{t-2}
 * − Y_{t-2}). In all three computing paths (the LocalParam draw, DrawSampleX and the formula code)
 * both second-lag terms are zero at periods 0 and 1. The recurrence therefore only uses two lags
 * from period 2 on.
 */
using System;
using Evdavik.Services;
using Evdavik.Destiny;
using Evdavik.Matrix;

namespace Evdavik.TimeSeries
{
	[YProcessAttribute("ARMA21","ARMA(1;1)+Mean Reversion")]
	public class RFARMA21 : RFA3
	{
		public override void Initialize()
		{
			ILocalizeString loc = Central.Instance.Translator();
			this.label = loc["RF.ARMA11MR"];
			this.ID = "ARMA21";
			string strybart = Sequences.YBar(this);
			this.Parameters.AddEW2Neg("Y");
			// Lets YBar start at period -2, matching the two-period lag the formula takes on YBar.
			this.Parameters["YBar"].StartPeriod=-2;
			RFParameter a0 = this.Parameters.AddNamed("a0",Sequences.Index("a","0"));
			RFParameter a1 = this.Parameters.AddNamed("a1",Sequences.Index("a","1"));
			RFParameter a2 = this.Parameters.AddNamed("a2",Sequences.Index("a","2"));
			RFParameter a3 = this.Parameters.AddNamed("a3",Sequences.Index("a","3"));
			RFParameter a4 = this.Parameters.AddNamed("a4",Sequences.Index("a","4"));
			// a5 is registered and displayed in the formula, and the draws and the formula code
			// apply its term.
			RFParameter a5 = this.Parameters.AddNamed("a5",Sequences.Index("a","5"));
			this.Parameters.AddNamed("epsilon",Sequences.Index(Sequences.Symbol("epsilon"),"-1"));
			this.Parameters.Add(RFYProcess.TParam);

			this.Formula.Html = 
				"<line>"+
								Sequences.YtEq() +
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
								Sequences.Epsilont()+
				"</line>"+
				"<line>"+
								strybart+
				"</line>";
		}


		protected class LocalParam : A3LocalParam
		{
			private readonly double a0, a1, a2, a3, a4, a5;
			public LocalParam(RFProcessArg arg) : base(arg)
			{
				this.a0 = arg.param["a0"];
				this.a1=arg.param["a1"];
				this.a2=arg.param["a2"];
				this.a3=arg.param["a3"];
				this.a4=arg.param["a4"];
				this.a5=arg.param["a5"];
			}
			public override void DrawSample(IDispensation disp)
			{
				// Example at period 1: the a2 and a5 terms are 0, so a0 0, a1 0.5, Y_0 4, a3 0.2,
				// YBar_0 5, a4 0 and ε_1 1 give 2 + 0.2 + 1 = 3.2. From period 2 on, both extra
				// terms are added.
				disp[Y]= a0 + a1*disp[disp.Period-1,Y] 
					+ (disp.Period<2 ? 0 : (a2*disp[disp.Period-2,Y]))
					+ a3*(YBar[disp.Period-1]-disp[disp.Period-1,Y])
					+ a4*disp[disp.Period-1,epsilon]
					+ (disp.Period<2 ? 0 : (a5*(YBar[disp.Period-2]-disp[disp.Period-2,Y])))
					+ disp[epsilon];
			}
		}
		public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
		{
			return new LocalParam(arg);
		}
		public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
		{
			RFA3.DrawSampleYBar(arg, sample);
			// The mean-reversion terms read YBar straight from the parameter set at periods t-1
			// and t-2, not the YBar value DrawSampleYBar just stored in the sample.
			arg[sample,"Y"]=arg.param["a0"]
				+arg.param["a1"]*arg[sample, "Y",-1]
				+(sample.Period<2 ? 0 : (arg.param["a2"]*arg[sample, "Y",-2]))
				+arg.param["a3"]*((double)arg.param["YBar",sample.Period-1,ParamType.Double]-arg[sample, "Y",-1])
				+arg.param["a4"]*arg[sample, "epsilon",-1]
				+(sample.Period<2 ? 0 : (arg.param["a5"]*((double)arg.param["YBar",sample.Period-2,ParamType.Double]-arg[sample, "Y",-2])))
				+arg[sample, "epsilon"];
		}
		public override void CreateFormula(FormulaCoder fc)
		{
			RFA3.CreateFormulaYBar(fc);
			// IF(@t<2;0;…) mirrors the Period < 2 checks in the two draw methods.
			fc.Declare("@Y=$a0+$a1*@Y[-1]+ "+
				"IF(@t<2;0;$a2*@Y[-2]) + "+
				"$a3*(@YBar[-1] - @Y[-1]) + " +
				"$a4 * @epsilon[-1] + " +
				"IF(@t<2;0;$a5*(@YBar[-2] - @Y[-2])) + @epsilon");
		}
	}
}
