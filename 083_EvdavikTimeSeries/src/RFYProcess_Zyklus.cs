/*
 * Models Y as a deterministic trend-plus-sine cycle c + b·t + A·sin(2π(t − phi)/Zykluslaenge) plus
 * the noise epsilon. RFZyklus keeps the cycle parameters fixed. Its InitializeSample writes the
 * cycle into a registered Z slot for every positive period, and DrawSampleX adds epsilon to it.
 * Its LocalParam precomputes the same cycle into an array of MaxYears values. RFMetaZyklus turns
 * all five cycle parameters into per-sample Cabinet draws and evaluates the cycle directly in each
 * period instead of reading Z.
 */
#region Using directives

using System;
using Evdavik.Algebra;
using static Evdavik.Central;
using Evdavik.Destiny;
using Constant = Evdavik.Destiny.Constant;

#endregion

namespace Evdavik.TimeSeries
{
    [YProcess("RFZyklus", "Zyklus")]
    public class RFZyklus : RFYProcess
    {
        public override void Initialize()
        {
            label = Services._CentralServices.Translator(Central.Instance)["RF.Zyklus"];
            ID = "RFZyklus";
            // Builds the displayed formula; the span names c, b, A, phi and Zykluslaenge match the
            // parameter names added below.
            Formula.Html = Sequences.YtEq() + Sequences.Plus(Sequences.Span("c", "c")) + Sequences.Mal(
                Sequences.Span("b", "b")) + Sequences.Plus(Sequences.Span("t", "t")) +
                           Sequences.Mal(Sequences.Span("A", "A")) + "sin<bracket>" + Sequences.Mal(
                               "<div><span>2") + Sequences.Mal("<symbol>pi</symbol>") +
                           "(t-<span Name=\"phi\"><symbol>phi</symbol></span>)</span><span Name=\"Zykluslaenge\">" +
                           "Zykluslänge</span></div>"
                           + Sequences.Plus("</bracket>") + Sequences.Epsilont();
            Parameters.AddNamed("c", "c");
            Parameters.AddNamed("b", "b");
            Parameters.AddNamed("A", "A");
            Parameters.AddNamed("phi", "<symbol>phi</symbol>");
            Parameters.AddNamed("Zykluslaenge", "Zykluslänge");
            Parameters.AddEW("Y");
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            base.InitializeRandom(arg, ri);
            // Z is registered as a constant 0 that is drawn manually with a yearly buffer, so its
            // per-period values come only from what InitializeSample writes.
            arg.RandomIndex["Z"] = ri.Register("Z", new Constant(0), Destiny.Destiny.Drawing.Manual, YearlyBufferProvider.Instance); 
        }

        public override void InitializeSample(RFProcessArg arg, IDispensation sample)
        {
            base.InitializeSample(arg, sample);
            double A = arg.param["A"];
            double b = arg.param["b"];
            double c = arg.param["c"];
            double phi = arg.param["phi"];
            double Zykluslaenge = arg.param["Zykluslaenge"];
            Int<Dispenser> z = arg.RandomIndex["Z"];

            // Runs after the base sample setup and fills Z for periods 0 through PosPeriods - 1.
            for (int i = 0; i < sample.PosPeriods; i++)
            {
                // Example: c 10, b 1, A 2, phi 0 and Zykluslaenge 4 give at i = 1: 10 + 1 +
                // 2·sin(π/2) = 13. A Zykluslaenge of 0 makes the sine argument infinite or NaN, so
                // Z is NaN.
                sample[i, z] = c + b * i + A * Math.Sin(2*Math.PI * (i - phi) / Zykluslaenge);
            }
            
        }

        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {

            // With the example Z of 13 and epsilon 0.5, Y is 13.5.
            arg[sample, "Y"] = arg[sample, "Z"] + arg[sample, "epsilon"];

        }

        

        public override void CreateFormula(FormulaCoder fc)
        {
            fc.Declare("@Y=@Z+@epsilon");
        }

        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            return new LocalParam(arg);
        }


        #region Nested type: LocalParam

        /// <summary>
        /// Precomputes the cycle once per allocation, so DrawSample is one array read plus epsilon;
        /// disp.Period must be below MaxYears.
        /// </summary>
        private class LocalParam : YProcessLocalParam
        {
            protected readonly double A;
            protected readonly double b;
            protected readonly double c;
            protected readonly double[] Z;

            public LocalParam(RFProcessArg arg) : base(arg)
            {
                A = arg.param["A"];
                b = arg.param["b"];
                c = arg.param["c"];
                double phi = arg.param["phi"];
                double Zykluslaenge = arg.param["Zykluslaenge"];
                Z = new double[arg.MaxYears];
                for (int i = 0; i < arg.MaxYears; i++)
                {
                    Z[i] = c + b * i + A * Math.Sin(2*Math.PI * (i - phi) / Zykluslaenge);
                }
            }

            public override void DrawSample(IDispensation disp)
            {
                disp[Y] = Z[disp.Period] + disp[epsilon];
            }
        }

        #endregion
    }

    /// <summary>
    /// Draws c, b, A, phi and Zykluslaenge per sample.
    /// </summary>
    [YProcess("RFMetaZyklus", "MetaZyklus")]
    public class RFMetaZyklus : RFZyklus
    {
        public override void Initialize()
        {
            base.Initialize();
            label = Services._CentralServices.Translator(Central.Instance)["RF.MetaZyklus"];
            ID = "RFMetaZyklus";
            // All five cycle parameters become Cabinet; InitializeRandom registers each after the
            // base call, which also registers Z.
            Parameters["c"].paramtype = ParamType.Cabinet;
            Parameters["b"].paramtype = ParamType.Cabinet;
            Parameters["A"].paramtype = ParamType.Cabinet;
            Parameters["phi"].paramtype = ParamType.Cabinet;
            Parameters["Zykluslaenge"].paramtype = ParamType.Cabinet;
        }


        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            base.InitializeRandom(arg, ri);
            InitializeCabinetParam("c", arg, ri);
            InitializeCabinetParam("b", arg, ri);
            InitializeCabinetParam("A", arg, ri);
            InitializeCabinetParam("phi", arg, ri);
            InitializeCabinetParam("Zykluslaenge", arg, ri);
        }

        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            // Resolves to the nested RFMetaZyklus.LocalParam, which reads each cycle parameter
            // from the sample rather than from a precomputed array.
            return new LocalParam(arg);
        }


        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            // Evaluates the cycle from this sample's draws at sample.Period, so the Z slot filled
            // by the base InitializeSample is not read here.
            arg[sample, "Y"] = arg[sample, "c"] + arg[sample, "b"]*sample.Period +
                               arg[sample, "A"] * Math.Sin(2* Math.PI* (sample.Period - arg[sample, "phi"]) / arg[sample, "Zykluslaenge"]) + 
                               arg[sample, "epsilon"];
               
        }

        #region Nested type: LocalParam

        private class LocalParam : YProcessLocalParam
        {
            protected readonly Int<Dispenser> A;
            protected readonly Int<Dispenser> b;
            protected readonly Int<Dispenser> c;
            protected readonly Int<Dispenser> phi;
            protected readonly Int<Dispenser> Zykluslaenge;

            public LocalParam(RFProcessArg arg) : base(arg)
            {
                A = arg.RandomIndex["A"];
                b = arg.RandomIndex["b"];
                c = arg.RandomIndex["c"];
                phi = arg.RandomIndex["phi"];
                Zykluslaenge = arg.RandomIndex["Zykluslaenge"];
            }

            public override void DrawSample(IDispensation disp)
            {
                // Same expression as DrawSampleX, with the five parameters looked up through their
                // dispenser indices.
                disp[Y] = disp[c] + disp[b]*disp.Period +
                          disp[A]*Math.Sin(2*Math.PI * (disp.Period - disp[phi]) / disp[Zykluslaenge]) +
                          disp[epsilon];
            }
        }

        #endregion
    }
}
