/*
 * Epsilon processes that draw uniformly between EpsMin and EpsMax. RFUniform registers a single
 * allocator and uses the Drawing mode, which defaults to a new draw per period; RFUniformL
 * switches this to a draw per loop. RFUniformD makes both bounds yearly and registers one
 * allocator for each period. In every case Initialize must run before InitializeRandom, because
 * InitializeRandom reads the settings that Initialize makes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Destiny;
using Evdavik.Matrix;
using Evdavik.Services;

namespace Evdavik.TimeSeries
{
    [EpsProcessAttribute("Uniform", "Uniform")]
    public class RFUniform : RFEpsilon
    {
        /// <summary>
        /// Read by InitializeRandom; subclasses change it in Initialize.
        /// </summary>
        protected Destiny.Destiny.Drawing Drawing { get; set; } = Destiny.Destiny.Drawing.PerPeriod;

        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.Uniform"];
            ID = "Uniform";
            Parameters.Add("EpsMin", Sequences.Index(Sequences.Symbol("epsilon"), "Min"));
            Parameters.Add("EpsMax", Sequences.Index(Sequences.Symbol("epsilon"), "Max"));
            Parameters["EpsMin"].paramtype = ParamType.Double;
            Parameters["EpsMax"].paramtype = ParamType.Double;
            Formula.Html = Sequences.Epsilont() + " = [" +
                           Sequences.Index(Sequences.Symbol("epsilon"), "Min") + "; " +
                           Sequences.Index(Sequences.Symbol("epsilon"), "Max") + "]";
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            arg.RandomIndex["epsilon"] = ri.Register("epsilon",
                new UniformAllocator(UniformDistribution.Create(arg.param["EpsMin"],
                    arg.param["EpsMax"])), Drawing);
        }
    }

    [EpsProcessAttribute("UniformL", "Uniform (einmalig gezogen)")]
    public class RFUniformL : RFUniform
    {
        public override void Initialize()
        {
            base.Initialize();
            label = _CentralServices.Translator(Central.Instance)["RF.UniformL"];
            ID = "UniformL";
            // Set after base.Initialize, which would otherwise leave PerPeriod in place.
            Drawing = Destiny.Destiny.Drawing.PerLoop;
        }
    }

    [EpsProcessAttribute("UniformD", "Uniform (jährlich verschieden)")]
    public class RFUniformD : RFUniform
    {
        public override void Initialize()
        {
            base.Initialize();
            label = _CentralServices.Translator(Central.Instance)["RF.UniformD"];
            ID = "UniformD";

            // Yearly bounds can be edited for the positive periods, and they are read per period
            // in InitializeRandom.
            Parameters["EpsMin"].periodicity = ParamPeriodicity.Yearly;
            Parameters["EpsMax"].periodicity = ParamPeriodicity.Yearly;
            Parameters["EpsMin"].EditablePeriods = editable.positive;
            Parameters["EpsMax"].EditablePeriods = editable.positive;
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            // The result is cast through object; an InvalidCastException is thrown if the runtime
            // list is not an IList<double>.
            var epsMin = (IList<double>)(object)arg.param.GetList("EpsMin", ParamType.Double);
            var epsMax = (IList<double>)(object)arg.param.GetList("EpsMax", ParamType.Double);

            // One allocator is built for each period from 0 to MaxYears-1, so each bounds list
            // needs at least MaxYears entries.
            ri.RegisterPerPeriod(
                "epsilon",
                Enumerable.Range(0, arg.MaxYears)
                    .Select(i => new UniformAllocator(UniformDistribution.Create(epsMin[i], epsMax[i]))));
        }
    }
}
