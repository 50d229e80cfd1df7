/*
 * Builds the epsilon random term of a process from one of five distributions: PERT, triangular,
 * exponential, normal or Pareto. Each family has three classes. The base class registers one
 * allocator under the name epsilon with Drawing PerPeriod. The L subclass takes the same path but
 * switches Drawing to PerLoop. The D subclass makes its parameters Yearly and registers one
 * allocator per year through RegisterPerPeriod. Initialize sets the label, ID, parameters and HTML
 * formula; InitializeRandom then reads the entered values from arg.param.
 */
using static Evdavik.Central;
using Evdavik.Destiny;
using Evdavik.Framework;
using Evdavik.Services;
// using Evdavik.Summary;
using Evdavik.TimeSeries;
using System;
using System.Linq;
using System.Collections.Generic;

namespace Evdavik.TimeSeries.Processes.EpsProcesses
{
    /// <summary>
    /// PERT epsilon with the parameters Min, Mod, Max and a lambda shape value, all typed Double.
    /// </summary>
    [EpsProcessAttribute("Pert", "Pert")]
    public class RFPert : RFEpsilon
    {
        /// <summary>
        /// The Add calls create the entries that the following Parameters[...] lines and the L and
        /// D subclasses then change, so they must come first.
        /// </summary>
        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.Pert"];
            ID = "Pert";
            Parameters.Add("EpsMin", "Min");
            Parameters.Add("EpsMod", "Mod");
            Parameters.Add("EpsMax", "Max");
            // The first argument is the key that InitializeRandom later reads from arg.param.
            Parameters.Add("Lambda", Sequences.Symbol("lambda"));
            Parameters["EpsMin"].paramtype = ParamType.Double;
            Parameters["EpsMod"].paramtype = ParamType.Double;
            Parameters["EpsMax"].paramtype = ParamType.Double;
            Parameters["Lambda"].paramtype = ParamType.Double;

            Formula.Html = Sequences.Epsilont() + " = Pert[Min; Mod; Max " + Sequences.Symbol("lambda") + "]";
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            // The values go to PERTDistribution in the order Min, Mod, Max, Lambda. The returned
            // index is stored in arg.RandomIndex under epsilon.
            arg.RandomIndex["epsilon"] =
                ri.Register("epsilon", new GenericAllocator(new PERTDistribution(arg.param["EpsMin"], arg.param["EpsMod"], arg.param["EpsMax"], arg.param["Lambda"])), this.Drawing);
        }
        /// <summary>
        /// Drawing is read only when InitializeRandom runs, so the PerLoop that RFPertL sets in
        /// Initialize takes effect only if Initialize ran first.
        /// </summary>
        protected Destiny.Destiny.Drawing Drawing { get; set; } = Destiny.Destiny.Drawing.PerPeriod;

    }
    /// <summary>
    /// Same parameters and formula as RFPert; only the label, ID and drawing mode differ.
    /// </summary>
    [EpsProcessAttribute("PertL", "Pert (einmalig gezogen)")]
    public class RFPertL : RFPert
    {
        public override void Initialize()
        {
            // Must run first because it creates the parameters and the formula; the label and ID
            // it sets are overwritten below.
            base.Initialize();
            label = _CentralServices.Translator(Central.Instance)["RF.PertL"];
            ID = "PertL";
            Drawing = Destiny.Destiny.Drawing.PerLoop;
        }
    }

    /// <summary>
    /// Makes all four PERT parameters yearly and builds a separate distribution for each year.
    /// </summary>
    [EpsProcessAttribute("PertD", "Pert (jährlich verschieden)")]
    public class RFPertD : RFPert
    {
        public override void Initialize()
        {
            base.Initialize();
            label = _CentralServices.Translator(Central.Instance)["RF.PertD"];
            ID = "PertD";

            Parameters["EpsMin"].periodicity = ParamPeriodicity.Yearly;
            Parameters["EpsMod"].periodicity = ParamPeriodicity.Yearly;
            Parameters["EpsMax"].periodicity = ParamPeriodicity.Yearly;
            Parameters["Lambda"].periodicity = ParamPeriodicity.Yearly;

            // Sets only the positive flag (0x2) of editable, not negative, insert or remove.
            Parameters["EpsMin"].EditablePeriods = editable.positive;
            Parameters["EpsMod"].EditablePeriods = editable.positive;
            Parameters["EpsMax"].EditablePeriods = editable.positive;
            Parameters["Lambda"].EditablePeriods = editable.positive;

        }

        /// <summary>
        /// Replaces the base registration entirely: nothing is written to arg.RandomIndex, and
        /// Drawing is not used.
        /// </summary>
        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            // Each cast throws unless GetList returns an IList<double>. Each list must hold at
            // least arg.MaxYears entries, because the selector below indexes them by year.
            var epsMin = (IList<double>)arg.param.GetList("EpsMin", ParamType.Double);
            var epsMod = (IList<double>)arg.param.GetList("EpsMod", ParamType.Double);
            var epsMax = (IList<double>)arg.param.GetList("EpsMax", ParamType.Double);
            var epsAlpha = (IList<double>)arg.param.GetList("Lambda", ParamType.Double);

            // Range(0, MaxYears) yields the indices 0 to MaxYears-1. With MaxYears = 3 there are
            // three allocators, and year 1 uses epsMin[1], epsMod[1], epsMax[1] and epsAlpha[1].
            // The Select is lazy, so a list that is too short fails only when RegisterPerPeriod
            // enumerates it.
            ri.RegisterPerPeriod("epsilon", Enumerable
                .Range(0, arg.MaxYears)
                .Select(i => new GenericAllocator(new PERTDistribution(epsMin[i], epsMod[i], epsMax[i], epsAlpha[i]))));
        }

    }

    /// <summary>
    /// Triangular epsilon over a minimum, a plan value and a maximum, following the same
    /// three-variant pattern as the PERT family.
    /// </summary>
    [EpsProcessAttribute("Dreieck", "Dreieck")]
    public class RFDreieck : RFEpsilon
    {
        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.Dreieck"];
            ID = "Dreieck";
            // The parameters are added as Min, Max, Plan, but Create receives them as Min, Plan,
            // Max; the keys decide which value goes where, not the order of addition.
            Parameters.Add("EpsMin", Sequences.Index(Sequences.Symbol("epsilon"), "Min"));
            Parameters.Add("EpsMax", Sequences.Index(Sequences.Symbol("epsilon"), "Max"));
            Parameters.Add("EpsPlan", Sequences.Index(Sequences.Symbol("epsilon"), "Plan"));
            Parameters["EpsMin"].paramtype = ParamType.Double;
            Parameters["EpsPlan"].paramtype = ParamType.Double;
            Parameters["EpsMax"].paramtype = ParamType.Double;

            Formula.Html = Sequences.Epsilont() + " = " + Sequences.Symbol("Delta") + "[" + Sequences.Index(Sequences.Symbol("epsilon"), "Min") + "; " + Sequences.Index(Sequences.Symbol("epsilon"), "Plan") + "; " + Sequences.Index(Sequences.Symbol("epsilon"), "Max") + "]";
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            // The allocator wraps whatever distribution TriangularDistribution.Create returns.
            arg.RandomIndex["epsilon"] =
                ri.Register("epsilon", new GenericAllocator(TriangularDistribution.Create(arg.param["EpsMin"], arg.param["EpsPlan"], arg.param["EpsMax"])), this.Drawing);
        }
        /// <summary>
        /// Defaults to PerPeriod; RFDreieckL sets PerLoop before InitializeRandom reads it.
        /// </summary>
        protected Destiny.Destiny.Drawing Drawing { get; set; } = Destiny.Destiny.Drawing.PerPeriod;

    }
    /// <summary>
    /// Identical to RFDreieck except for the label, the ID and Drawing set to PerLoop.
    /// </summary>
    [EpsProcessAttribute("DreieckL", "Dreieck (einmalig gezogen)")]
    public class RFDreieckL : RFDreieck
    {
        public override void Initialize()
        {
            base.Initialize();
            label = _CentralServices.Translator(Central.Instance)["RF.DreieckL"];
            ID = "DreieckL";
            Drawing = Destiny.Destiny.Drawing.PerLoop;
        }
    }

    /// <summary>
    /// Makes Min, Max and Plan yearly with only the positive edit flag, then builds one triangular
    /// distribution per year.
    /// </summary>
    [EpsProcessAttribute("DreieckD", "Dreieck (jährlich verschieden)")]
    public class RFDreieckD : RFDreieck
    {
        public override void Initialize()
        {
            base.Initialize();
            label = _CentralServices.Translator(Central.Instance)["RF.DreieckD"];
            ID = "DreieckD";

            Parameters["EpsMin"].periodicity = ParamPeriodicity.Yearly;
            Parameters["EpsMax"].periodicity = ParamPeriodicity.Yearly;
            Parameters["EpsPlan"].periodicity = ParamPeriodicity.Yearly;

            Parameters["EpsMin"].EditablePeriods = editable.positive;
            Parameters["EpsMax"].EditablePeriods = editable.positive;
            Parameters["EpsPlan"].EditablePeriods = editable.positive;

        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            var epsMin = (IList<double>)arg.param.GetList("EpsMin", ParamType.Double);
            var epsMax = (IList<double>)arg.param.GetList("EpsMax", ParamType.Double);
            var epsPlan = (IList<double>)arg.param.GetList("EpsPlan", ParamType.Double);

            // As in RFPertD, each list needs at least MaxYears entries; year i passes epsMin[i],
            // epsPlan[i], epsMax[i] in that order.
            ri.RegisterPerPeriod("epsilon", Enumerable
                .Range(0, arg.MaxYears)
                .Select(i => new GenericAllocator(TriangularDistribution.Create(epsMin[i], epsPlan[i], epsMax[i]))));
        }

    }

    /// <summary>
    /// Exponential epsilon with a single rate parameter under the lowercase key lambda, unlike
    /// Lambda in the PERT family.
    /// </summary>
    [EpsProcessAttribute("Exponential", "Exponential")]
    public class RFExponential : RFEpsilon
    {
        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.Exponential"];
            ID = "Exponential";
            Parameters.Add("lambda", Sequences.Symbol("lambda", "Lambda"));
            Parameters["lambda"].paramtype = ParamType.Double;
            Formula.Html = Sequences.Epsilont() + "=Exp(" + Sequences.Symbol("lambda", "Lambda") + ")";
        }

        /// <summary>
        /// Shared by the single and the yearly variant, so both handle rates that are not positive
        /// in the same way.
        /// </summary>
        protected IAllocator GetAllocator(double lambda)
        {
            // Writing !(lambda > 0) also catches NaN. For lambda = 0, -1 or NaN the comparison is
            // false, so the result is a Constant(0.0) allocator instead of a distribution.
            if (!(lambda > 0)) return new Constant(0.0);

            return new GenericAllocator(new ExponentialDistribution(lambda));
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            arg.RandomIndex["epsilon"] =
                ri.Register("epsilon", GetAllocator(arg.param["lambda"]), this.Drawing);
        }
        protected Destiny.Destiny.Drawing Drawing { get; set; } = Destiny.Destiny.Drawing.PerPeriod;

    }
    /// <summary>
    /// Identical to RFExponential except for the label, the ID and Drawing set to PerLoop.
    /// </summary>
    [EpsProcessAttribute("ExponentialL", "Exponential (einmalig gezogen)")]
    public class RFExponentialL : RFExponential
    {
        public override void Initialize()
        {
            base.Initialize();
            label = _CentralServices.Translator(Central.Instance)["RF.ExponentialL"];
            ID = "ExponentialL";
            Drawing = Destiny.Destiny.Drawing.PerLoop;
        }
    }

    /// <summary>
    /// Makes lambda yearly, and each year's value passes through GetAllocator on its own.
    /// </summary>
    [EpsProcessAttribute("ExponentialD", "Exponential (jährlich verschieden)")]
    public class RFExponentialD : RFExponential
    {
        public override void Initialize()
        {
            base.Initialize();
            label = _CentralServices.Translator(Central.Instance)["RF.ExponentialD"];
            ID = "ExponentialD";

            Parameters["lambda"].periodicity = ParamPeriodicity.Yearly;
            Parameters["lambda"].EditablePeriods = editable.positive;

        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            // The local named sigma holds the yearly list read under the key lambda.
            var sigma = (IList<double>)arg.param.GetList("lambda", ParamType.Double);

            // With the lambda list [0.5, 0, 2] and MaxYears = 3 this yields an exponential
            // allocator, a Constant(0.0) and another exponential allocator.
            ri.RegisterPerPeriod("epsilon", Enumerable
                .Range(0, arg.MaxYears)
                .Select(i => GetAllocator(sigma[i])));
        }

    }

    /// <summary>
    /// Normal epsilon with mean 0. Initialize adds no parameter, yet this class and RFNormalD read
    /// the key sigma, so an entry with that name has to exist in Parameters and arg.param by the
    /// time they run.
    /// </summary>
    [EpsProcessAttribute("Normal", "Normal")]
    public class RFNormal : RFEpsilon
    {
        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.Normal"];
            ID = "Normal";
            Formula.Html = Sequences.EpsilonNormal(this);
        }
        protected IAllocator GetAllocator(double sigma)
        {
            // A sigma of 0, a negative sigma or NaN yields Constant(0.0) instead of a
            // distribution.
            if (!(sigma > 0)) return new Constant(0.0);

            // NormalAllocation gets mean 0.0 and the same sigma that is set on the distribution.
            return new NormalAllocation(new NormalDistributionMy0 { Sigma = sigma }, 0.0, sigma);
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            arg.RandomIndex["epsilon"] =
                ri.Register("epsilon", GetAllocator(arg.param["sigma"]), this.Drawing);
        }
        protected Destiny.Destiny.Drawing Drawing { get; set; } = Destiny.Destiny.Drawing.PerPeriod;
    }
    /// <summary>
    /// Identical to RFNormal except for the label, the ID and Drawing set to PerLoop.
    /// </summary>
    [EpsProcessAttribute("NormalL", "Normal (einmalig gezogen)")]
    public class RFNormalL : RFNormal
    {
        public override void Initialize()
        {
            base.Initialize();
            label = _CentralServices.Translator(Central.Instance)["RF.NormalL"];
            ID = "NormalL";
            Drawing = Destiny.Destiny.Drawing.PerLoop;
        }
    }

    [EpsProcessAttribute("NormalD", "Normal (jährlich verschieden)")]
    public class RFNormalD : RFNormal
    {
        /// <summary>
        /// Does not call base.Initialize; it repeats the label, ID and formula steps itself and
        /// then makes sigma yearly.
        /// </summary>
        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.NormalD"];
            ID = "NormalD";
            Formula.Html = Sequences.EpsilonNormal(this);

            Parameters["sigma"].periodicity = ParamPeriodicity.Yearly;
            Parameters["sigma"].EditablePeriods = editable.positive;
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            var sigma = (IList<double>)arg.param.GetList("sigma", ParamType.Double);

            // Builds one allocator per year index through GetAllocator, so a year with sigma 0
            // gives a constant zero while the other years stay normal.
            ri.RegisterPerPeriod("epsilon", Enumerable
                .Range(0, arg.MaxYears)
                .Select(i => GetAllocator(sigma[i])));
        }

    }



    /// <summary>
    /// Pareto epsilon over the parameters Grenze and Potenz, shown in the formula as Grenze and k.
    /// </summary>
    [EpsProcessAttribute("Pareto", "Pareto")]
    public class RFPareto : RFEpsilon
    {
        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.Pareto"];
            ID = "Pareto";
            Parameters.Add("Grenze", "Grenze");
            Parameters.Add("Potenz", "k");
            Parameters["Grenze"].paramtype = ParamType.Double;
            Parameters["Potenz"].paramtype = ParamType.Double;
            Formula.Html = Sequences.Epsilont() + " = P(Grenze; k)";
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            arg.RandomIndex["epsilon"] =
                ri.Register("epsilon", new GenericAllocator(new ParetoDistribution { Alpha = arg.param["Grenze"], Beta = arg.param["Potenz"] }), this.Drawing);
        }
        protected Destiny.Destiny.Drawing Drawing { get; set; } = Destiny.Destiny.Drawing.PerPeriod;

    }
    /// <summary>
    /// Identical to RFPareto except for the label, the ID and Drawing set to PerLoop.
    /// </summary>
    [EpsProcessAttribute("ParetoL", "Pareto (einmalig gezogen)")]
    public class RFParetoL : RFPareto
    {
        public override void Initialize()
        {
            base.Initialize();
            label = _CentralServices.Translator(Central.Instance)["RF.ParetoL"];
            ID = "ParetoL";
            Drawing = Destiny.Destiny.Drawing.PerLoop;
        }
    }

    /// <summary>
    /// Makes Grenze and Potenz yearly with only the positive edit flag.
    /// </summary>
    [EpsProcessAttribute("ParetoD", "Pareto (jährlich verschieden)")]
    public class RFParetoD : RFPareto
    {
        public override void Initialize()
        {
            base.Initialize();
            label = _CentralServices.Translator(Central.Instance)["RF.ParetoD"];
            ID = "ParetoD";
            Parameters["Grenze"].periodicity = ParamPeriodicity.Yearly;
            Parameters["Potenz"].periodicity = ParamPeriodicity.Yearly;

            Parameters["Grenze"].EditablePeriods = editable.positive;
            Parameters["Potenz"].EditablePeriods = editable.positive;

        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            var epsGrenze = (IList<double>)arg.param.GetList("Grenze", ParamType.Double);
            var epsPotenz = (IList<double>)arg.param.GetList("Potenz", ParamType.Double);

            // Year i builds ParetoDistribution with Alpha = epsGrenze[i] and Beta = epsPotenz[i];
            // both lists need at least MaxYears entries.
            ri.RegisterPerPeriod("epsilon", Enumerable
                .Range(0, arg.MaxYears)
                .Select(i => new GenericAllocator(new ParetoDistribution { Alpha = epsGrenze[i], Beta = epsPotenz[i] })));
        }

    }
}
