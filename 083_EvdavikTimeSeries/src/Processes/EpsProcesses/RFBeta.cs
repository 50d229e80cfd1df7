/*
 * Defines the epsilon process whose values come from a Beta4Distribution built from the parameters
 * Alpha, Beta, EpsMin and EpsMax. Initialize declares these four double parameters and the display
 * formula. InitializeRandom then registers one allocator under "epsilon" and stores the returned
 * index in arg.RandomIndex, where RFProcessArg's indexers later resolve "epsilon". Drawing,
 * PerPeriod by default, is passed to that registration and subclasses may change it.
 */
namespace Evdavik.TimeSeries.Processes.EpsProcesses
{
    using Evdavik.Destiny;
    using Evdavik.Services;
    using Evdavik.Sim;
    using System;

    [EpsProcess("Beta", "Beta")]
    public class RFBeta : RFEpsilon
    {

        public override void Initialize()
        {
            this.label = Central.Instance.Translator()["RF.Beta"];
            this.ID = "Beta";

            Parameters.Add("Alpha", Sequences.Symbol("alpha"));
            Parameters.Add("Beta", Sequences.Symbol("beta"));
            // EpsMin and EpsMax use the same indexed epsilon symbol as the formula below, so the
            // parameter table and the formula show matching names.
            Parameters.Add("EpsMin", Sequences.Index(Sequences.Symbol("epsilon"), "Min"));
            Parameters.Add("EpsMax", Sequences.Index(Sequences.Symbol("epsilon"), "Max"));

            Parameters["Alpha"].paramtype = ParamType.Double;
            Parameters["Beta"].paramtype = ParamType.Double;
            Parameters["EpsMin"].paramtype = ParamType.Double;
            Parameters["EpsMax"].paramtype = ParamType.Double;

            Formula.Html
                = Sequences.Epsilont() + " = " + Sequences.Symbol("Beta") + "["
                + Sequences.Symbol("alpha") + "; " + Sequences.Symbol("beta") + "; "
                + Sequences.Index(Sequences.Symbol("epsilon"), "Min") + "; "
                + Sequences.Index(Sequences.Symbol("epsilon"), "Max") + "]"
                ;

        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            // Each parameter is read as a single value here; RFBetaD, whose parameters are yearly,
            // overrides this method.
            arg.RandomIndex["epsilon"] =
                ri.Register("epsilon", new GenericAllocator(new Beta4Distribution(arg.param["Alpha"], arg.param["Beta"], arg.param["EpsMin"], arg.param["EpsMax"])), this.Drawing);
        }

        /// <summary>
        /// Gets or sets the drawing type
        /// </summary>
        protected Evdavik.Destiny.Destiny.Drawing Drawing { set; get; } = Evdavik.Destiny.Destiny.Drawing.PerPeriod;

    }
}
