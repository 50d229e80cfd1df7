/*
 * Makes Z a direct copy of R. It adds Z as a yearly double parameter and registers a per-period
 * random slot for Z. It fills Z from R in three places: for negative periods in InitializeSample,
 * per draw by variable name in DrawSampleX, and per draw through cached dispenser indices in
 * DLocalParam. It does one stage earlier what RFLimitUnlimited does, but it has its own
 * local-parameter class because it does not derive from RFLimits.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

using Evdavik.Services;

namespace Evdavik.TimeSeries
{
	using Destiny;
    // using Coder;

    public class RFNoFormula : RFZProcess
    {
        public const string TargetVariable = "Z";
        public const string SourceVariable = "R";

        public override TargetInterface Interface => m_intf;
        /// <summary>
        /// Shared by all instances: Z is the output and R the input.
        /// </summary>
        private static readonly TargetInterface m_intf = new TargetInterface("Z", "R");

        public override void Initialize()
        {
            label = Central.Instance.Translator()["RF.Direct"];
            ID = "NoFormula";
            Formula.Html = Sequences.VarTEq(TargetVariable) + Sequences.Index(SourceVariable, "t");
            // Unlike the X parameter in RFLimits, this parameter sets no StartPeriod or
            // EditablePeriods.
            RFParameter target = new RFParameter
            {
                name = TargetVariable,
                labelhtml = Sequences.Index("Z", "t"),
                paramtype = ParamType.Double,
                periodicity = ParamPeriodicity.Yearly, 
            };

            Parameters.Add(target);
        }



		public override void InitializeSample(RFProcessArg arg, IDispensation sample)
        {
            base.InitializeSample(arg, sample);
            // For NegPeriods 3, this copies R into Z at t = -3, -2 and -1, after the base class
            // has initialised the sample.
            for (int t =  - sample.NegPeriods; t<0; t++)
			{
                sample[t, arg.RandomIndex["Z"]] = sample[t, arg.RandomIndex["R"]];
			}
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
		    // DLocalParam reads this "Z" index back. The "R" index it also reads is registered by
		    // RFXProcess.InitializeRandom.
		    arg.RandomIndex["Z"] = ri.Register("Z", new ProcessSample(arg, this, AllocationType.PerPeriod), Evdavik.Destiny.Destiny.Drawing.PerPeriod);
        }


        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            return new DLocalParam( arg);
        }


		public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
		{
			arg[sample, TargetVariable] = arg[sample, SourceVariable];
		}

        public override void CreateFormula(FormulaCoder fc)
        {
            fc.Declare($"@{TargetVariable}=@{SourceVariable}");
        }
        #region inner classes

	    protected class DLocalParam : ProcessLocalParam
        {
            protected readonly Int<Dispenser> Source;
            protected readonly Int<Dispenser> Target;

            public DLocalParam(RFProcessArg arg)
            {
                Target = arg.RandomIndex["Z"];
                Source = arg.RandomIndex["R"];
            }

            public override void DrawSample(IDispensation disp)
            {
				disp[Target] = disp[Source];
			}
        }
		#endregion
	}

}
