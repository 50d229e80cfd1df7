/*
 * Makes a0, a1, a3 and a4 of ARMA(1;1) random Cabinet parameters, each registered as a random
 * index after the base registration. YBar stays deterministic. LocalParam reuses the precomputed
 * YBar array from A3LocalParam and reads only the four coefficients from each dispensation.
 */
using Evdavik.Services;
using Evdavik.Destiny;

namespace Evdavik.TimeSeries
{
	[YProcessAttribute("MetaARMA11","MetaARMA(1;1)")]
	public class RFMetaARMA11 : RFARMA11
	{
		private class LocalParam : A3LocalParam
		{
			private readonly Int<Dispenser> a0, a1, a3, a4;
			public LocalParam(RFProcessArg arg) : base(arg)
			{
				this.a0 = arg.RandomIndex["a0"];
				this.a1 = arg.RandomIndex["a1"];
				this.a3 = arg.RandomIndex["a3"];
				this.a4 = arg.RandomIndex["a4"];
			}
			public override void DrawSample(IDispensation disp)
			{
				disp[Y] = disp[a0] + disp[a1] * disp[disp.Period - 1, Y] + disp[a3] * (YBar[disp.Period - 1] - disp[disp.Period - 1, Y]) + disp[a4] * disp[disp.Period - 1, epsilon] + disp[epsilon];
			}
		}

		public override void Initialize()
		{
			base.Initialize();
			this.label = Central.Instance.Translator()["RF.MetaARMA11"];
			this.ID = "MetaARMA11";
			this.Parameters["a0"].paramtype=ParamType.Cabinet;
			this.Parameters["a1"].paramtype=ParamType.Cabinet;
			this.Parameters["a3"].paramtype=ParamType.Cabinet;
			this.Parameters["a4"].paramtype=ParamType.Cabinet;
		}

		public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
		{
			base.InitializeRandom(arg, ri);
			this.InitializeCabinetParam("a0",arg,ri);
			this.InitializeCabinetParam("a1",arg,ri);
			this.InitializeCabinetParam("a3",arg,ri);
			this.InitializeCabinetParam("a4",arg,ri);
		}

		public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
		{
			return new LocalParam(arg);
		}

		public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
		{
			// YBar is not recomputed here; the lagged value comes from what the sample already
			// holds, such as the series RFA3.InitializeSample writes for every period.
			arg[sample, "Y"] = arg[sample, "a0"] +
				arg[sample, "a1"] * arg[sample, "Y", -1] +
				arg[sample, "a3"] * (arg[sample, "YBar", -1] - arg[sample, "Y", -1]) +
				arg[sample, "a4"] * arg[sample, "epsilon", -1] +
				arg[sample, "epsilon"];
		}
	}
}
