/*
 * Implements random walks in which each period's Y adds the noise epsilon to last period's Y.
 * RFRandomWalk has no drift, RFRandomWalkDrift adds a fixed constant a0 per step, and
 * RFMetaRandomWalkDrift adds an a0 drawn per sample. Each class pairs a named-lookup DrawSampleX
 * and a matching formula text with a LocalParam whose DrawSample does the same step through
 * dispenser indices, reading Y at disp.Period - 1 as the lag.
 */
#region Using directives

using System;
using Evdavik.Algebra;
using static Evdavik.Central;
using Evdavik.Destiny;

#endregion

namespace Evdavik.TimeSeries
{
    [YProcess("RandomWalk", "Random Walk")]
    public class RFRandomWalk : RFYProcess
    {
        public override void Initialize()
        {
            label = Services._CentralServices.Translator(Central.Instance)["RF.RandomWalk"];
            ID = "RandomWalk";
            Parameters.AddEW1Neg("Y");
            Formula.Html = Sequences.YtEq() + Sequences.Plus(Sequences.Index("Y", "t-1")) + Sequences.Epsilont();
        }

        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            return new DriftLocalParam(arg);
        }


        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            // Example: last Y 50 and epsilon 1.5 give Y 51.5.
            arg[sample, "Y"] = arg[sample, "Y", -1] + arg[sample, "epsilon"];
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            fc.Declare("@Y = @Y[-1] + @epsilon");
        }

        #region Nested type: DriftLocalParam

        /// <summary>
        /// Needs no cached values; the step uses only the Y and epsilon indices it refers to
        /// unqualified.
        /// </summary>
        private class DriftLocalParam : YProcessLocalParam
        {
            public DriftLocalParam(RFProcessArg arg) : base(arg)
            {
            }

            public override void DrawSample(IDispensation disp)
            {
                disp[Y] = disp[disp.Period - 1, Y] + disp[epsilon];
            }
        }

        #endregion
    }

    [YProcess("RandomWalkDrift", "Random Walk mit Drift")]
    public class RFRandomWalkDrift : RFYProcess
    {
        public override void Initialize()
        {
            label = Services._CentralServices.Translator(Central.Instance)["RF.RandomWalkDrift"];
            ID = "RandomWalkDrift";
            Parameters.AddEW1Neg("Y");
            RFParameter a0 = Parameters.AddNamed("a0", Sequences.Index("a", "0"));
            Formula.Html = Sequences.YtEq() + Sequences.Plus(a0.labelhtml) + Sequences.Plus(Sequences.Index("Y", "t-1")) +
                           Sequences.Epsilont();
        }


        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            // Example: a0 0.2, last Y 50 and epsilon 1.5 give Y 51.7.
            arg[sample, "Y"] = arg.param["a0"] + arg[sample, "Y", -1] + arg[sample, "epsilon"];
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            fc.Declare("@Y = $a0 + @Y[-1] + @epsilon");
        }

        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            return new DriftLocalParam(arg);
        }

        #region Nested type: DriftLocalParam

        private class DriftLocalParam : YProcessLocalParam
        {
            /// <summary>
            /// a0 is read once when the LocalParam is built, so every period of this allocation
            /// adds the same drift.
            /// </summary>
            public readonly double a0;

            public DriftLocalParam(RFProcessArg arg) : base(arg)
            {
                a0 = arg.param["a0"];
            }

            public override void DrawSample(IDispensation disp)
            {
                disp[Y] = a0 + disp[disp.Period - 1, Y] + disp[epsilon];
            }
        }

        #endregion
    }

    /// <summary>
    /// Drift a0 is drawn per sample. The LocalParam path reads a0 from the sample's own slot as well.
    /// </summary>
    [YProcess("MetaRandomWalkDrift", "Meta Random Walk mit Drift")]
    public class RFMetaRandomWalkDrift : RFRandomWalkDrift
    {
        public override void Initialize()
        {
            base.Initialize();
            label = Services._CentralServices.Translator(Central.Instance)["RF.MetaRandomWalkDrift"];
            ID = "MetaRandomWalkDrift";
            Parameters["a0"].paramtype = ParamType.Cabinet;
        }


        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            base.InitializeRandom(arg, ri);
            // Registers the Cabinet a0 after the base registrations, giving each sample its own
            // drift value.
            InitializeCabinetParam("a0", arg, ri);
        }


        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            arg[sample, "Y"] = arg[sample, "a0"] + arg[sample, "Y", -1] + arg[sample, "epsilon"];
        }

        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            // A new nested type is needed because RFRandomWalkDrift.DriftLocalParam is private and
            // holds a fixed a0.
            return new MetaDriftLocalParam(arg);
        }

        /// <summary>
        /// Reads the drawn drift a0 of each sample instead of a fixed value.
        /// </summary>
        private class MetaDriftLocalParam : YProcessLocalParam
        {
            private readonly Int<Dispenser> a0;

            public MetaDriftLocalParam(RFProcessArg arg) : base(arg)
            {
                a0 = arg.RandomIndex["a0"];
            }

            public override void DrawSample(IDispensation disp)
            {
                // Example: a sample that drew a0 of -0.1, with last Y 50 and epsilon 1.5, gets Y
                // 51.4.
                disp[Y] = disp[a0] + disp[disp.Period - 1, Y] + disp[epsilon];
            }
        }
    }
}
