/*
 * Defines two risk factor process types. SimplifiedGrafikProcess models Y as a curve value plus an
 * autoregressive term w. Its curve is a Bezier through four (BezX, BezY) points, and
 * InitializeParameter writes it into the Bez slot for each period. RFProcessAddZyklus adds a sine
 * cycle with amplitude A, phase phi and length Zykluslaenge to Y to give R, choosing its evaluator
 * by which parameters are zero. Each type states its rule three ways: per-sample LocalParam code,
 * DrawSampleX by name, and a FormulaCoder declaration.
 */
using norlebex.uprofil;
using Evdavik;
using Evdavik.BaseCtrl;
// using Evdavik.Central;  (a type, not a namespace)
using Evdavik.Destiny;
using Evdavik.Services;
using Evdavik.TimeSeries;
// using Evdavik.TimeSeries.Functions;
// using Evdavik.XmlServices;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Xml.Linq;
// using TSMaths;

namespace norlebex.Risikofaktor.Simplified
{
    [YProcessAttribute("GraficProcess", "Grafic Process")]
    public class SimplifiedGrafikProcess : RFYProcess
    {
        /// <summary>
        /// Declares the parameters and the displayed formula Y_t = Bez_t + w_t with w_t =
        /// a4·w_{t-1} + ε_t; EpsilonMax defaults to 10.
        /// </summary>
        public override void Initialize()
        {

            string Bez = "Bez";
            this.label = Central.Instance.Translator()["RF.GraficProcess"];
            this.ID = "GraficProcess";
            this.Parameters.AddNamed("BezierMax", "BezierMax");
            this.Parameters.AddNamed("EpsilonMax", "EpsilonMax");
            this.Parameters["EpsilonMax"].DefaultValue = 10.0;

            // Bez, BezX and BezY are periodic process parameters whose periods can be inserted and
            // removed; BezX and BezY give the curve points read in InitializeParameter.
            this.Parameters.Add(new RFParameter()
            {
                name = Bez,
                labelhtml = Sequences.Index(Bez, "t"),
                paramtype = ParamType.PROCESS,
                periodicity = ParamPeriodicity.Periodic,
                EditablePeriods = editable.positive_range | editable.insert | editable.remove
            });

            this.Parameters.AddEW1Neg("Y");
            var w = this.Parameters.AddEW1Neg("w");
            var a4 = this.Parameters.AddNamed("a4", Sequences.Index("a", "4"));
            var Beznew = new RFParameter()
            {
                name = "BezX",
                labelhtml = Sequences.Index("BezX", "t"),
                paramtype = ParamType.PROCESS,
                periodicity = ParamPeriodicity.Periodic,
                EditablePeriods = editable.positive_range | editable.insert | editable.remove
            };
            this.Parameters.Add(Beznew);
            var Beznew2 = new RFParameter()
            {
                name = "BezY",
                labelhtml = Sequences.Index("BezY", "t"),
                paramtype = ParamType.PROCESS,
                periodicity = ParamPeriodicity.Periodic,
                EditablePeriods = editable.positive_range | editable.insert | editable.remove
            };
            this.Parameters.Add(Beznew2);
            this.Formula.Html = "<line>" + Sequences.YtEq() + Sequences.Index(Bez, "t") + " + " + Sequences.Index("w", "t") + "</line>"
            + "<line>" + w.labelhtml + " = " + a4.labelhtml + " * " + Sequences.Index("w", "t-1") + " + " + Sequences.Epsilont() + "</line>";
           
        }
        /// <summary>
        /// w is drawn each period from this process. Bez is registered as manually drawn with a
        /// yearly buffer, to be filled by InitializeParameter rather than by a draw.
        /// </summary>
        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            base.InitializeRandom(arg, ri);
            arg.RandomIndex["w"] = ri.Register("w", new ProcessSample(arg, this, AllocationType.PerPeriod), Destiny.Drawing.PerPeriod, null);
            arg.RandomIndex["Bez"] = ri.Register("Bez", new Constant(3.33), Destiny.Drawing.Manual, YearlyBufferProvider.Instance);
        }
        /// <summary>
        /// Only Bez is computed here; every other parameter is left to the base.
        /// </summary>
        protected override void InitializeParameter(RFProcessArg arg, IDispensation sample, RFParameter p)
        {
            string Bez = "Bez";
            if (p.name == Bez)
            {
                var aii = new PointF[4];

                // The four control points are periods 0 to 3 of BezX and BezY.
                for (int i = 0; i < 4; i++)
                {
                    aii[i] = new PointF((float)(double)arg.param["BezX", i, ParamType.PROCESS], (float)(double)arg.param["BezY", i, ParamType.PROCESS]);
                }
                var xx = Evdavik.Curve.Bezier.ToPolygon(aii);
                var xt = new double[sample.PosPeriods];
                // For each period i, takes the Y of the first polygon point before the last whose
                // X exceeds i. Points with X 0.4, 1.2, 2.5 give period 0 the Y at 0.4 and period 1
                // the Y at 1.2. If no point qualifies, the period stays 0.
                for (int i = 0; i < sample.PosPeriods; i++)
                    for (int j = 0; j < xx.Length - 1; j++)
                        if (xx[j].X > i)
                        {
                            xt[i] = xx[j].Y;
                            break;
                        }
                var idx = arg.RandomIndex[Bez];
                // Writes the curve into the Bez slot for every positive period of the sample.
                for (int i = 0; i < sample.PosPeriods; i++)
                    sample[i, idx] = xt[i];
            }
            else
                base.InitializeParameter(arg, sample, p);
        }

        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            return new LocalParam(arg);
        }
        /// <summary>
        /// Reads a4 and the slot indices once per allocation, so DrawSample only does arithmetic.
        /// </summary>
        private class LocalParam : RFYProcess.YProcessLocalParam
        {
            private readonly double a4;
            private readonly Evdavik.Int<Dispenser> w;
            private readonly Evdavik.Int<Dispenser> Bez;
            public LocalParam(RFProcessArg arg) : base(arg)
            {
                a4 = arg.param["a4"];
                // the curve values InitializeParameter wrote into the "Bez" dispenser
                Bez = arg.RandomIndex["Bez"];
                w = arg.RandomIndex["w"];
            }

            public override void DrawSample(Evdavik.Destiny.IDispensation disp)
            {
                // The previous period's w times a4 plus this period's epsilon; w 2, a4 0.5 and
                // epsilon 0.1 give 1.1.
                double x = disp[disp.Period - 1, w] * a4 + disp[epsilon];
                disp[w] = x;
                // Bez holds the curve value of the current period.
                disp[Y] = disp[Bez] + x;
            }

        }
        /// <summary>
        /// Same rule by name, but Bez is read from the parameter table for the current period
        /// rather than from the Bez slot.
        /// </summary>
        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            string Bez = "Bez";
            arg[sample, "w"] = arg[sample, "w", -1] * arg.param["a4"] + arg[sample, "epsilon"];
            arg[sample, "Y"] = (double)arg.param[Bez, sample.Period, ParamType.PROCESS] + arg[sample, "w"];
        }
        public override void CreateFormula(FormulaCoder fc)
        {
            // $ names are parameters and @ names are sampled values, with [-1] the previous
            // period, matching DrawSampleX.
            fc.Declare("@w=@w[-1]*$a4+@epsilon");
            fc.Declare("@Y=$Bez + @w");
        }

    }
    [XProcessAttribute("AddedZyklus", "Add Zyklus")]
    public class RFProcessAddZyklus : RFXProcess
    {
        /// <summary>
        /// Sets label and ID before base.Initialize, then declares the output R, amplitude A, phase
        /// phi and cycle length, which defaults to 1.
        /// </summary>
        public override void Initialize()
        {
            this.label = Central.Instance.Translator()["RF.AddedZyklus"];
            this.ID = "AddedZyklus";
            base.Initialize();
            Formula.Html = Sequences.VarTEq("R") + Sequences.Plus(Sequences.Index("Y", "t")) + Sequences.Mal("A") + "sin"
                + "<bracket>" + Sequences.Mal("<div><span>2") + Sequences.Mal("<symbol>pi</symbol>")
                + "(t-<symbol>phi</symbol>)</span><span>Zykluslänge</span></div>"
                + Sequences.Plus("</bracket>") + Sequences.Epsilont();

            Parameters.AddEW("R");
            Parameters.Add("A", "A");
            Parameters.Add("phi", "<symbol>phi</symbol>");
            Parameters.Add("Zykluslaenge", "Zykluslänge");
            Parameters["Zykluslaenge"].DefaultValue = 1.0;
        }
        /// <summary>
        /// An A of 0 adds no cycle, so RFProcessDirect.LocalParam is used; a phi of 0 drops the
        /// phase subtraction; otherwise the full formula is used.
        /// </summary>
        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            if (arg.param["A"] == 0)
                return new RFProcessDirect.LocalParam(arg);
            if (arg.param["phi"] == 0)
                return new LocalParamWithoutPhi(arg);
            return new LocalParam(arg);
        }
        private class LocalParam : ProcessLocalParam
        {
            protected readonly double A;
            protected readonly double phi;
            protected readonly Evdavik.Int<Dispenser> X, Y;
            protected readonly double PiZK;
            public LocalParam(RFProcessArg arg)
            {
                A = arg.param["A"];
                phi = arg.param["phi"];
                X = arg.RandomIndex["R"];
                Y = arg.RandomIndex["Y"];
                // 2π over the cycle length, computed once. With Zykluslaenge 4, phi 1 and period 2
                // the sine is sin(π/2·1) = 1, so R = Y + A. With length 1, phi 0 and whole-number
                // periods, the sine is 0 up to rounding.
                PiZK = 2 * Math.PI / arg.param["Zykluslaenge"];
            }
            public override void DrawSample(IDispensation disp)
            {
                disp[X] = disp[Y] + A * Math.Sin(PiZK * (disp.Period - phi));
            }
        }
        private class LocalParamWithoutPhi : LocalParam
        {
            public LocalParamWithoutPhi(RFProcessArg arg) : base(arg)
            {
                // Enforces the precondition from PrivateAllocation that phi is 0.
                if (phi != 0) throw new InvalidOperationException();
            }
            public override void DrawSample(IDispensation disp)
            {
                disp[X] = disp[Y] + A * Math.Sin(PiZK * disp.Period);
            }
        }
        /// <summary>
        /// Same formula by name, recomputing 2π/Zykluslaenge on every call.
        /// </summary>
        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            arg[sample, "R"] = arg[sample, "Y"] + (double)arg.param["A"] * Math.Sin(2 * Math.PI * (sample.Period - (double)arg.param["phi"]) / (double)arg.param["Zykluslaenge"]);
        }
        public override void CreateFormula(FormulaCoder fc)
        {
            fc.Declare("@R=@Y+$A*(Sin(Pi*2*((@t-$phi)/$Zykluslaenge)))");
        }
    }
}
