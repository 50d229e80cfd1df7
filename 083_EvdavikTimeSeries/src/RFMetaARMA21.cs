/*
 * Extends the base ARMA process so that nine of its coefficients are drawn per sample instead of
 * fixed, and adds a mean-reverting path YBar. Initialize retypes those parameters as Cabinet, and
 * InitializeRandom registers each one after the base registration. DrawSampleX first advances YBar
 * for the period. It then computes Y from lagged Y, the lagged gaps between YBar and Y, and lagged
 * epsilon, all weighted by the drawn coefficients.
 */
#region Using directives

using System;
using Evdavik.Algebra;
using static Evdavik.Central;
using Evdavik.Destiny;

#endregion

namespace Evdavik.TimeSeries
{
    [YProcess("MetaARMA21", "Meta ARMA(1;1)+Mean Reversion")]
    public class RFMetaARMA21 : RFARMA21
    {
        public override void Initialize()
        {
            base.Initialize();
            label = Services._CentralServices.Translator(Central.Instance)["RF.MetaARMA11MR"];
            ID = "MetaARMA21";
            // Switching these to Cabinet is what lets DrawSampleX read them as arg[sample, name],
            // one value per sample.
            Parameters["a0"].paramtype = ParamType.Cabinet;
            Parameters["a1"].paramtype = ParamType.Cabinet;
            Parameters["a2"].paramtype = ParamType.Cabinet;
            Parameters["a3"].paramtype = ParamType.Cabinet;
            Parameters["a4"].paramtype = ParamType.Cabinet;
            Parameters["a5"].paramtype = ParamType.Cabinet;
            Parameters["wybar"].paramtype = ParamType.Cabinet;
            Parameters["ay"].paramtype = ParamType.Cabinet;
            Parameters["YDoubleBar"].paramtype = ParamType.Cabinet;
        }


        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            return null;
        }

        

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            // The base registrations run first, then one registration per Cabinet parameter named
            // in Initialize; the two lists must stay in step.
            base.InitializeRandom(arg, ri);
            InitializeCabinetParam("a0", arg, ri);
            InitializeCabinetParam("a1", arg, ri);
            InitializeCabinetParam("a2", arg, ri);
            InitializeCabinetParam("a3", arg, ri);
            InitializeCabinetParam("a4", arg, ri);
            InitializeCabinetParam("a5", arg, ri);
            InitializeCabinetParam("wybar", arg, ri);
            InitializeCabinetParam("ay", arg, ri);
            InitializeCabinetParam("YDoubleBar", arg, ri);
        }

        protected void DrawSampleXBar(RFProcessArg arg, IDispensation sample)
        {
            // YBar grows by wybar on its previous value, adds the yearly m, and adds ay times the
            // gap to YDoubleBar raised to the number of periods left until T; with T at 10 and
            // period 7 the gap is cubed.
            arg[sample, "YBar"] =
                arg[sample, "YBar", -1] * (1 + arg[sample, "wybar"]) +
                (double)arg.param["m", sample.Period, ParamType.Double] +
                arg[sample, "ay"] * Math.Pow(arg[sample, "YBar", -1] - arg[sample, "YDoubleBar"],
                                             arg[sample, "T"] - sample.Period);
        }

        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            // YBar is written for the current period before Y is computed, so the next period
            // finds it as its one-period lag.
            DrawSampleXBar(arg, sample);
            arg[sample, "Y"] =
                arg[sample, "a0"] +
                arg[sample, "a1"]*arg[sample, "Y", -1] +
                ((sample.Period < 2)? 0 : arg[sample, "a2"] * arg[sample, "Y", -2])  +
                arg[sample, "a3"]*(arg[sample, "YBar", -1] - arg[sample, "Y", -1])+
                arg[sample, "a4"]*arg[sample, "epsilon", -1]+
                ((sample.Period < 2)? 0 : arg[sample, "a5"] * (arg[sample, "YBar", -2] - arg[sample, "Y", -2])) +
                arg[sample, "epsilon"];
        }
    }
}
