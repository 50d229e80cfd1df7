/*
 * Provides a first-order moving-average process in which Y in each period is a constant a0, plus
 * a4 times last period's noise, plus the current noise. RFMA1 uses fixed a0 and a4, read once into
 * LocalParam. RFMetaMA1 makes both of them Cabinet parameters drawn per sample and reads them
 * through dispenser indices. Y has no autoregressive lag, so the only link between periods is
 * epsilon.
 */
#region Using directives

using System;
using Evdavik.Algebra;
using static Evdavik.Central;
using Evdavik.Destiny;

#endregion

namespace Evdavik.TimeSeries
{
    [YProcess("MA1", "MA(1)")]
    public class RFMA1 : RFYProcess
    {
        public override void Initialize()
        {
            label = Services._CentralServices.Translator(Central.Instance)["RF.MA1"];
            ID = "MA1";
            Parameters.AddEW1Neg("Y");
            RFParameter a0 = Parameters.AddNamed("a0", Sequences.Index("a", "0"));
            RFParameter a4 = Parameters.AddNamed("a4", Sequences.Index("a", "4"));
            // Registers a parameter named epsilon, labelled as epsilon at t-1, alongside the
            // formula's own epsilon term.
            RFParameter epsilon = Parameters.AddNamed("epsilon", Sequences.Index(Sequences.Symbol("epsilon"), "t-1"));
            Formula.Html = Sequences.YtEq() + Sequences.Plus(a0.labelhtml) + Sequences.Mal(a4.labelhtml) +
                           Sequences.Plus(Sequences.Index(Sequences.Symbol("epsilon"), "t-1")) +
                           Sequences.Epsilont();
        }

        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            return new LocalParam(arg);
        }


        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            // Example: a0 1, a4 0.5, last epsilon 2 and current epsilon -0.3 give Y = 1 + 1 - 0.3
            // = 1.7.
            arg[sample, "Y"] = arg.param["a0"] + arg.param["a4"]*arg[sample, "epsilon", -1] + arg[sample, "epsilon"];
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            fc.Declare("@Y=$a0 + $a4*@epsilon[-1] + @epsilon");
        }

        #region Nested type: LocalParam

        protected class LocalParam : YProcessLocalParam
        {
            /// <summary>
            /// Fixed coefficients read once per allocation; protected, so types derived from
            /// LocalParam can reach them.
            /// </summary>
            protected readonly double a0;
            protected readonly double a4;

            public LocalParam(RFProcessArg arg) : base(arg)
            {
                a0 = arg.param["a0"];
                a4 = arg.param["a4"];
            }

            public override void DrawSample(IDispensation disp)
            {
                disp[Y] = a0 + a4*disp[disp.Period - 1, epsilon] + disp[epsilon];
            }
        }

        #endregion
    }

    [YProcess("MetaMA1", "Meta MA(1)")]
    public class RFMetaMA1 : RFMA1
    {
        public override void Initialize()
        {
            base.Initialize();
            label = Services._CentralServices.Translator(Central.Instance)["RF.MetaMA1"];
            ID = "MetaMA1";
            // Marked Cabinet here and registered in InitializeRandom, so DrawSampleX reads a
            // per-sample a0 and a4.
            Parameters["a0"].paramtype = ParamType.Cabinet;
            Parameters["a4"].paramtype = ParamType.Cabinet;
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            base.InitializeRandom(arg, ri);
            InitializeCabinetParam("a0", arg, ri);
            InitializeCabinetParam("a4", arg, ri);
        }

        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            // Resolves to RFMetaMA1.LocalParam, which hides the base nested type and looks a0 and
            // a4 up per sample.
            return new LocalParam(arg);
        }


        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            arg[sample, "Y"] = arg[sample, "a0"] + arg[sample, "a4"]*arg[sample, "epsilon", -1] + arg[sample, "epsilon"];
        }

        #region Nested type: LocalParam

        private class LocalParam : YProcessLocalParam
        {
            protected readonly Int<Dispenser> a0;
            protected readonly Int<Dispenser> a4;

            public LocalParam(RFProcessArg arg) : base(arg)
            {
                a0 = arg.RandomIndex["a0"];
                a4 = arg.RandomIndex["a4"];
            }

            public override void DrawSample(IDispensation disp)
            {
                // Same formula as RFMA1, with disp[a0] and disp[a4] taken from this sample's
                // draws.
                disp[Y] = disp[a0] + disp[a4]*disp[disp.Period - 1, epsilon] + disp[epsilon];
            }
        }

        #endregion
    }
}
