/*
 * Variant of the beta epsilon process whose four parameters hold one value per year, with a
 * separate distribution for each year's epsilon draws. Initialize extends the base setup, then
 * marks the parameters yearly and editable. InitializeRandom reads the yearly lists and registers
 * them through RegisterPerPeriod instead of a single allocator.
 */
namespace Evdavik.TimeSeries.Processes.EpsProcesses
{
    using Evdavik.Destiny;
    // using Evdavik.Destiny.Transformation;
    using Evdavik.Services;
    using Evdavik.Sim;
    using System.Collections.Generic;
    using System.Linq;


    [EpsProcess("BetaD", "Beta (jährlich verschieden)")]
    public class RFBetaD : RFBeta
    {
        public override void Initialize()
        {
            // Must run first, since the parameters changed below are created there.
            base.Initialize();

            this.label = Central.Instance.Translator()["RF.BetaD"];
            this.ID = "BetaD";

            // Yearly double parameters also get their own manual channel in
            // RFProcessArg.InitializeRandom, registered under their internal name.
            Parameters["EpsMin"].periodicity = ParamPeriodicity.Yearly;
            Parameters["EpsMax"].periodicity = ParamPeriodicity.Yearly;
            Parameters["Alpha"].periodicity = ParamPeriodicity.Yearly;
            Parameters["Beta"].periodicity = ParamPeriodicity.Yearly;

            Parameters["EpsMin"].EditablePeriods = editable.positive;
            Parameters["EpsMax"].EditablePeriods = editable.positive;
            Parameters["Alpha"].EditablePeriods = editable.positive;
            Parameters["Beta"].EditablePeriods = editable.positive;

        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            var epsMin = (IList<double>)arg.param.GetList("EpsMin", ParamType.Double);
            var epsMax = (IList<double>)arg.param.GetList("EpsMax", ParamType.Double);
            var epsAlpha = (IList<double>)arg.param.GetList("Alpha", ParamType.Double);
            var epsBeta = (IList<double>)arg.param.GetList("Beta", ParamType.Double);

            // One allocator per year index from 0 to MaxYears−1, so with MaxYears 3, year 2 uses
            // Alpha[2], Beta[2], EpsMin[2] and EpsMax[2]; each list needs at least MaxYears
            // entries.
            ri.RegisterPerPeriod("epsilon",
                Enumerable.Range(0, arg.MaxYears).Select(i => new GenericAllocator(new Beta4Distribution(epsAlpha[i], epsBeta[i], epsMin[i], epsMax[i])))
                );
        }
    }
}
