/*
 * Turns AR(1) into a version in which a1, a3, wybar, ay and YDoubleBar are Cabinet parameters,
 * registered as random values so each sample draws its own. Because YBar then differs per sample,
 * AR1MetaParam and DrawSampleX recompute YBar inside the sample each period before computing Y.
 * They do not use one shared precomputed series.
 */
using System;
using Evdavik.Services;
using Evdavik.Destiny;

namespace Evdavik.TimeSeries
{
	[YProcessAttribute("MetaAR1","Meta AR(1)")]
	public class RFMetaAR1 : RFAR1
	{


		protected class AR1MetaParam : AR3MetaParam
		{
			protected readonly Int<Dispenser> a1, a3;
			public AR1MetaParam(RFProcessArg arg) : base(arg)
			{
				this.a1 = arg.RandomIndex["a1"];
				this.a3 = arg.RandomIndex["a3"];
			}
			public override void DrawSample(IDispensation disp)
			{
				DrawSampleYBar(disp);
				disp[Y] = disp[a1] * disp[disp.Period-1,Y] + disp[a3] * (disp[disp.Period-1,YBar] - disp[disp.Period-1,Y]) + disp[epsilon];
			}
		}

		public override void Initialize()
		{
			// Runs after base.Initialize so the named parameters are in place before their types
			// are changed.
			base.Initialize();
			this.label = Central.Instance.Translator()["RF.MetaAR1"];
			this.ID = "MetaAR1";
			this.Parameters["a1"].paramtype=ParamType.Cabinet;
			this.Parameters["a3"].paramtype=ParamType.Cabinet;
			this.Parameters["wybar"].paramtype=ParamType.Cabinet;
			this.Parameters["ay"].paramtype=ParamType.Cabinet;
			this.Parameters["YDoubleBar"].paramtype=ParamType.Cabinet;
		}

		public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
		{
			return (this == null) ? null : new AR1MetaParam(arg);
		}

		public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
		{
			// The base registration, including YBar, comes first. Each InitializeCabinetParam call
			// then adds one random index, which AR1MetaParam and its base class look up by name.
			base.InitializeRandom(arg, ri);
			this.InitializeCabinetParam("a1",arg,ri);
			this.InitializeCabinetParam("a3",arg,ri);
			this.InitializeCabinetParam("wybar",arg,ri);
			this.InitializeCabinetParam("ay",arg,ri);
			this.InitializeCabinetParam("YDoubleBar",arg,ri);
		}

		protected static void DrawSampleXBar(RFProcessArg arg, IDispensation sample)
		{
			// Reads wybar, ay, YDoubleBar and T from the sample instead of the fixed parameter
			// set, while m still comes from the parameter set for each period.
			arg[sample,"YBar"]=arg[sample,"YBar",-1]*(1+ arg[sample,"wybar"]) + 
				(double)arg.param["m",sample.Period,ParamType.Double] +
				arg[sample,"ay"]*System.Math.Pow(arg[sample,"YBar",-1] - arg[sample,"YDoubleBar"],arg[sample,"T"]-sample.Period);
		}
		public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
		{
			RFMetaAR1.DrawSampleXBar(arg, sample);
			arg[sample,"Y"]=arg[sample,"a1"]*arg[sample,"Y",-1]+
				arg[sample,"a3"]*(arg[sample,"YBar",-1]-arg[sample,"Y",-1])+
				arg[sample,"epsilon"];
		}
	}
}
