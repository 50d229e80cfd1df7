/*
 * Supplies the target-level series YBar for the mean-reverting Y processes, following YBar_t =
 * YBar_{t-1}·(1+wybar) + m_t + ay·(YBar_{t-1} − YDoubleBar)^(T−t). A3LocalParam computes it once
 * per allocation from fixed values. AR3MetaParam computes it per dispensation from random
 * coefficients, DrawSampleYBar writes it into a sample through arg, and CreateFormulaYBar emits it
 * as formula text. InitializeSample fills YBar for every period in increasing order, because each
 * period reads the one before.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Services;
using Evdavik.Destiny;
using Evdavik.Matrix;

namespace Evdavik.TimeSeries
{
	public abstract class RFA3 : RFYProcess
	{
		#region Meta

		protected abstract class A3LocalParam : RFYProcess.YProcessLocalParam
		{
			protected readonly IList<double> YBar;
			public A3LocalParam(RFProcessArg arg) : base(arg)
			{
				double wybar = arg.param["wybar"];
				double ay = arg.param["ay"];
				double YDoubleBar = arg.param["YDoubleBar"];
				// The seed at index -1 is added first, so YBar[t-1] at t = 0 reads it. Example:
				// seed 100, wybar 0.02, m_0 1 and ay 0 give YBar[0] = 100·1.02 + 1 = 103.
				this.YBar = new IndexOffsetArray<double>(-1,arg.MaxYears+1);
				this.YBar.Add((double)arg.param["YBar",-1,ParamType.Double]);
				for(int t = 0; t < arg.MaxYears; t++)
				{
					double m = (double)arg.param["m",t,ParamType.Double];
					// The exponent here is T - t, as in the other YBar formulas in this class.
					this.YBar.Add(YBar[t-1]*(1+wybar) + m + ay * Math.Pow((YBar[t-1] - YDoubleBar),arg.param["T"] - t));
				}
			}
		}
		protected abstract class AR3MetaParam : RFYProcess.YProcessLocalParam
		{
			/// <summary>
			/// These hold random indexes, so each dispensation reads its own drawn values, while m
			/// and T stay fixed for every sample.
			/// </summary>
			private readonly Int<Dispenser> wybar, ay, YDoubleBar;
			protected readonly Int<Dispenser> YBar;
			private readonly double[] m;
			private double T;
			
			public AR3MetaParam(RFProcessArg arg) : base(arg)
			{
				this.wybar = arg.RandomIndex["wybar"];
				this.ay = arg.RandomIndex["ay"];
				this.YDoubleBar = arg.RandomIndex["YDoubleBar"];
				this.YBar = arg.RandomIndex["YBar"];
				this.T = arg.param["T"];
				m = arg.param.GetList("m",ParamType.Double).Cast<double>().ToArray();
			}
			/// <summary>
			/// Reads the previous period's YBar from the same dispensation, so periods have to be
			/// drawn in increasing order.
			/// </summary>
			protected void DrawSampleYBar(IDispensation disp)
			{
				disp[YBar] = disp[disp.Period-1,YBar] * (1+disp[wybar]) + m[disp.Period] + disp[ay] * Math.Pow((disp[disp.Period-1,YBar] - disp[YDoubleBar]),T-disp.Period);
			}
		}
		#endregion

		#region Methods
		public override void Initialize()
		{
			RFParameter YBar = new RFParameter
			{
				name="YBar",
				labelhtml=Sequences.Index(Sequences.Bar("Y"),"t"),
				paramtype=ParamType.Double,
				periodicity=ParamPeriodicity.Yearly
			};

			this.Parameters.Add(YBar);
			this.Parameters.Add(RFYProcess.TParam);
		}

		protected static void DrawSampleYBar(RFProcessArg arg, IDispensation sample)
		{
			arg[sample, "YBar"] = arg[sample, "YBar", -1] * (1 + arg.param["wybar"]) + 
				(double)arg.param["m", sample.Period, ParamType.Double] +
				arg.param["ay"] * System.Math.Pow(arg[sample, "YBar", -1] - arg.param["YDoubleBar"], arg.param["T"] - sample.Period);
		}

		protected static void CreateFormulaYBar(FormulaCoder fc)
		{
			fc.Declare("@YBar=@YBar[-1]*(1+$wybar)+$m+ $ay *Pow(@YBar[-1]-$YDoubleBar; $T-@t)");
		}

		public override void InitializeSample(RFProcessArg arg, IDispensation sample)
		{
			base.InitializeSample(arg, sample);
			// Filling all periods needs the sample to start at period 0 and to be a
			// RandomParameter, whose SetPeriod moves it through time. The period is reset to 0
			// afterwards so later draws start at the beginning.
			if (sample.Period != 0)
				throw new InvalidOperationException();
			RandomParameter ran = sample as RandomParameter;
			if (ran == null)
				throw new InvalidOperationException();
			for(int t = 0; t < sample.PosPeriods; t++)
			{
				ran.SetPeriod(t);
				RFA3.DrawSampleYBar(arg, sample);
			}
			ran.SetPeriod(0);
		}

		public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
		{
			base.InitializeRandom(arg, ri);
			// AR3MetaParam looks up the index stored here under YBar, so this registration has to
			// come before that class is constructed. Manual drawing leaves the values to be
			// written by code such as InitializeSample.
			arg.RandomIndex["YBar"] = ri.Register("YBar",new ProcessSample(arg,this,Evdavik.Destiny.AllocationType.SameOnY),Evdavik.Destiny.Destiny.Drawing.Manual,YearlyBufferProvider.Instance);
		}
		#endregion

	}
}
