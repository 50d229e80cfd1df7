/*
 * Simulates Y as a running total of yearly increments DeltaY. Each increment compounds the
 * previous one by 1+r and adds a yearly amount D, a constant W and the noise epsilon. DeltaY is
 * registered as its own per-period random quantity, so the previous increment can be read back in
 * the next period. RFOldStyle holds r and W fixed and caches them in LocalParam, while
 * RFMetaOldStyle draws them per sample and its LocalParam holds their indices instead. Both paths
 * compute DeltaY first and then add it to last year's Y.
 */
#region Using directives

using System;
using Evdavik.Algebra;
using static Evdavik.Central;
using Evdavik.Destiny;

#endregion

namespace Evdavik.TimeSeries
{
    [YProcess("RFOld", "DAR Manuell")]
    public class RFOldStyle : RFYProcess
    {
        public override void Initialize()
        {
            label = Services._CentralServices.Translator(Central.Instance)["RF.RFOld"];
            ID = "RFOld";
            // Y starts at period -1 and only its negative periods are editable, which is where the
            // lag Y[-1] of period 0 falls.
            Parameters.Add(new RFParameter
                               {
                                   name = "Y",
                                   labelhtml = Sequences.Index("Y", "t"),
                                   StartPeriod = -1,
                                   paramtype = ParamType.Double,
                                   periodicity = ParamPeriodicity.Yearly,
                                   EditablePeriods = editable.negative
                               });
            Parameters.Add(new RFParameter
                               {
                                   name = "D",
                                   labelhtml = Sequences.Index("D", "t"),
                                   paramtype = ParamType.Double,
                                   periodicity = ParamPeriodicity.Yearly,
                                   EditablePeriods = editable.positive
                               });
            // DeltaY is listed but not editable in any period; its values come only from sampling.
            Parameters.Add(new RFParameter
                               {
                                   name = "DeltaY",
                                   labelhtml = Sequences.DeltaYt(),
                                   paramtype = ParamType.Double,
                                   periodicity = ParamPeriodicity.Yearly,
                                   EditablePeriods = editable.none
                               });
            RFParameter r = Parameters.AddNamed("r", "r");
            RFParameter W = Parameters.AddNamed("W", "W");
            Formula.Html = Sequences.ToLine(Sequences.YtEq() + Sequences.Plus(Sequences.Index("Y", "-1")) +
                                            Sequences.DeltaYt()) +
                           Sequences.ToLine(Sequences.DeltaYt() + "=(1+" + r.labelhtml + Sequences.Mal(")") +
                                            Sequences.Symbol("Delta") + Sequences.Plus(Sequences.Index("Y", "t-1")) +
                                            Sequences.Plus(Sequences.Index("D", "t")) + Sequences.Plus(W.labelhtml) +
                                            Sequences.Epsilont());
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            base.InitializeRandom(arg, ri);
            // Drawing.PerPeriod with a ProcessSample allocation gives DeltaY a slot in each sample
            // and period, which DrawSampleX reads as its lag and LocalParam looks up through
            // RandomIndex.
            arg.RandomIndex["DeltaY"] = ri.Register("DeltaY", new ProcessSample(arg, this, AllocationType.HyperPrior),
                                                    Destiny.Destiny.Drawing.PerPeriod, null);
        }

        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            return new LocalParam(arg);
        }

        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            // Example: r 0.1, previous DeltaY 2, D 1, W 0.5 and epsilon -0.2 give DeltaY = 2.2 + 1
            // + 0.5 - 0.2 = 3.5.
            arg[sample, "DeltaY"] =
                (1 + arg.param["r"])*arg[sample, "DeltaY", -1] + (double)arg.param["D", sample.Period, ParamType.Double] +
                arg.param["W"] + arg[sample, "epsilon"];
            // Must follow the DeltaY line, since it adds this period's increment; with last year's
            // Y at 100 the example gives 103.5.
            arg[sample, "Y"] = arg[sample, "Y", -1] + arg[sample, "DeltaY"];
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            fc.Declare("@DeltaY = (1+$r)*@DeltaY[-1] + $D + $W + @epsilon");
            fc.Declare("@Y = @Y[-1] + @DeltaY");
        }

        #region Nested type: LocalParam

        /// <summary>
        /// Reads r, W and the yearly D values once, so DrawSample needs only array and slot
        /// lookups.
        /// </summary>
        protected class LocalParam : YProcessLocalParam
        {
            private readonly double[] D;
            private Int<Dispenser> DeltaY;
            private readonly double r;
            private readonly double W;

            public LocalParam(RFProcessArg arg) : base(arg)
            {
                r = arg.param["r"];
                W = arg.param["W"];
                D = new double[arg.MaxYears];
                for (int i = 0; i < arg.MaxYears; i++)
                {
                    D[i] = (double)arg.param["D", i, ParamType.Double];
                }
                // Reads the index registered in InitializeRandom, so InitializeRandom has to run
                // before PrivateAllocation.
                DeltaY = arg.RandomIndex["DeltaY"];
            }

            public override void DrawSample(IDispensation disp)
            {
                // The increment is kept in a local so Y uses exactly the value just stored in the
                // DeltaY slot.
                double deltaY = (1 + r)*disp[disp.Period - 1, DeltaY] + D[disp.Period] + W + disp[epsilon];
                disp[DeltaY] = deltaY;
                disp[Y] = disp[disp.Period - 1, Y] + deltaY;
            }
        }

        #endregion
    }

    /// <summary>
    /// Same recursion, but r and W are drawn per sample.
    /// </summary>
    [YProcess("MetaRFOld", "Meta DAR Manuell")]
    public class RFMetaOldStyle : RFOldStyle
    {
        public override void Initialize()
        {
            base.Initialize();
            label = Services._CentralServices.Translator(Central.Instance)["RF.MetaRFOld"];
            ID = "MetaRFOld";
            // Retyping r and W as Cabinet makes arg[sample, "r"] and arg[sample, "W"] per-sample
            // values; InitializeRandom registers both.
            Parameters["W"].paramtype = ParamType.Cabinet;
            Parameters["r"].paramtype = ParamType.Cabinet;
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            // The base call registers DeltaY before the Cabinet parameters are added.
            base.InitializeRandom(arg, ri);
            InitializeCabinetParam("W", arg, ri);
            InitializeCabinetParam("r", arg, ri);
        }


        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            // Inside this class LocalParam names the nested type below, which hides
            // RFOldStyle.LocalParam and reads r and W from the sample rather than caching them.
            return new LocalParam(arg);
        }

        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            arg[sample, "DeltaY"] =
                (1 + arg[sample, "r"])*arg[sample, "DeltaY", -1] + (double)arg.param["D", sample.Period, ParamType.Double] +
                arg[sample, "W"] + arg[sample, "epsilon"];
            arg[sample, "Y"] = arg[sample, "Y", -1] + arg[sample, "DeltaY"];
        }

        #region Nested type: LocalParam

        protected class LocalParam : YProcessLocalParam
        {
            private readonly double[] D;
            private Int<Dispenser> DeltaY;
            private readonly Int<Dispenser> r;
            private readonly Int<Dispenser> W;

            public LocalParam(RFProcessArg arg) : base(arg)
            {
                r = arg.RandomIndex["r"];
                W = arg.RandomIndex["W"];
                D = new double[arg.MaxYears];
                for (int i = 0; i < arg.MaxYears; i++)
                {
                    D[i] = (double)arg.param["D", i, ParamType.Double];
                }
                DeltaY = arg.RandomIndex["DeltaY"];
            }

            public override void DrawSample(IDispensation disp)
            {
                // disp[r] and disp[W] fetch this sample's drawn values; otherwise the step matches
                // RFOldStyle.
                double deltaY = (1 + disp[r])*disp[disp.Period - 1, DeltaY] + D[disp.Period] + disp[W] + disp[epsilon];
                disp[DeltaY] = deltaY;
                disp[Y] = disp[disp.Period - 1, Y] + deltaY;
            }
        }

        #endregion
    }
}
