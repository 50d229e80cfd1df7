/*
 * Defines four processes that derive R from Y. Direct copies Y. Eintritt keeps Y or uses an
 * alternative, depending on a uniform draw. Log takes the exponential of Y, and Wachstum compounds
 * the previous R by Y. Each process sets its label, ID and formula display in Initialize.
 * DrawSampleX computes R for one sample, and CreateFormula declares the same rule as an equation
 * for FormulaCoder.
 */
using System;
using Evdavik.Algebra;
using Evdavik.Destiny;
using Evdavik.Matrix;
using Evdavik.Services;

namespace Evdavik.TimeSeries
{
    [XProcessAttribute("Direct", "Direkt")]
    public class RFProcessDirect : RFXProcess
    {
        public override void Initialize()
        {
            base.Initialize();
            label = _CentralServices.Translator(Central.Instance)["RF.Direct"];
            ID = "Direct";
            Formula.Html = Sequences.VarTEq("R") + Sequences.Index("Y", "t");
        }

        public override void InitializeSample(RFProcessArg arg, IDispensation sample)
        {
            base.InitializeSample(arg, sample);
            // History periods run from -NegPeriods to -1, and R's history is copied from Y.
            for (int i = -sample.NegPeriods; i < 0; i++)
                sample[i, arg.RandomIndex["R"]] = sample[i, arg.RandomIndex["Y"]];
        }

        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            return new LocalParam(arg);
        }

        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            arg[sample, "R"] = arg[sample, "Y"];
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            fc.Declare("@R=@Y");
        }

        public class LocalParam : ProcessLocalParam
        {
            protected readonly Int<Dispenser> X;
            protected readonly Int<Dispenser> Y;

            /// <summary>
            /// The Y and R registers are looked up once here, so DrawSample copies between them
            /// without any name lookup.
            /// </summary>
            public LocalParam(RFProcessArg arg)
            {
                Y = arg.RandomIndex["Y"];
                X = arg.RandomIndex["R"];
            }

            public override void DrawSample(IDispensation disp)
            {
                disp[X] = disp[Y];
            }
        }
    }

    [XProcessAttribute("Eintritt", "Eintritt")]
    public class
        RFProcessEintritt : RFXProcess
    {
        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.Occurence"];
            ID = "Eintritt";
            base.Initialize();
            var XOccurence = Parameters.AddNamed("XOccurence", "Wkt");
            XOccurence.paramtype = ParamType.Double;
            var XAlternative = Parameters.AddNamed("XAlternative", Sequences.Index("R", "alt"));
            Formula.Html = Sequences.VarTEq("R") + "IF(wktOccurence &lt; " + XOccurence.labelhtml + ", Y, " +
                           XAlternative.labelhtml + ")";
        }

        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            // wktOccurence is a standard uniform draw for each period, so XOccurence acts as the
            // chance of keeping Y. With XOccurence 0.3, a draw of 0.25 gives Y, while a draw of
            // 0.7 gives XAlternative.
            arg[sample, "R"] = arg[sample, "wktOccurence"] < arg.param["XOccurence"]
                ? arg[sample, "Y"]
                : arg.param["XAlternative"];
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            // IF arguments are separated by semicolons here. ReplaceParam resolves both "$"
            // parameters before the '@' references get the rfid prefix.
            fc.Declare("@R=IF(@wktOccurence<$XOccurence; @Y; $XAlternative)");
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            base.InitializeRandom(arg, ri);
            // The register stored here is what DrawSampleX reads as "wktOccurence".
            arg.RandomIndex["wktOccurence"] = ri.Register("wktOccurence", new UniformAllocator(new StandardUniformDistribution()), Destiny.Destiny.Drawing.PerPeriod);
        }
    }


    [XProcessAttribute("Log", "Logarithmisch")]
    public class RFProcessLog : RFXProcess
    {
        public override void Initialize()
        {
            base.Initialize();
            label = _CentralServices.Translator(Central.Instance)["RF.Log"];
            ID = "Log";
            Formula.Html = Sequences.VarTEq("R") + "<offset><base>e</base><super>" + Sequences.Index("Y", "t") +
                           "</super></offset>";
        }

        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            arg[sample, "R"] = Math.Exp(arg[sample, "Y"]);
        }

        public override void InitializeSample(RFProcessArg arg, IDispensation sample)
        {
            base.InitializeSample(arg, sample);
            // History is filled as R = exp(Y); for example, Y = 0 gives R = 1.
            for (int i = -sample.NegPeriods; i < 0; i++)
                sample[i, arg.RandomIndex["R"]] = Math.Exp(sample[i, arg.RandomIndex["Y"]]);
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            fc.Declare("@R=Exp(@Y)");
        }
    }

    [XProcessAttribute("Wachstum", "Wachstum")]
    public class RFProcessWachstum : RFXProcess
    {
        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.Growth"];
            ID = "Wachstum";
            Formula.Html = Sequences.VarTEq("R") + Sequences.Mal(Sequences.Index("R", "t-1")) + " (1+" +
                           Sequences.Index("Y", "t") + ")";
            Parameters.AddEW1Neg("R");
        }

        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            // Growth compounds the previous period: R[-1] = 100 and Y = 0.05 give R = 105.
            arg[sample, "R"] = arg[sample, "R", -1]*(1 + arg[sample, "Y"]);
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            // With rfid "A" this becomes "A_R[-1]*(1+A_Y)".
            fc.Declare("@R=@R[-1]*(1+@Y)");
        }
    }
}
