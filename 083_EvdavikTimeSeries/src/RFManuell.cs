/*
 * Models a series whose value in each year is a user-entered yearly level Y plus the noise term
 * epsilon. Initialize declares the single yearly parameter and the displayed formula. DrawSampleX
 * evaluates the rule through named lookups, and CreateFormula emits the same relation as text.
 * LocalParam reads every yearly level once, so DrawSample only indexes an array.
 */
#region Using directives

using System;
using Evdavik.Algebra;
using static Evdavik.Central;
using Evdavik.Destiny;

#endregion

namespace Evdavik.TimeSeries
{
    [YProcess("Manuell", "Manuell")]
    public class RFManuell : RFYProcess
    {
        public override void Initialize()
        {
            label = Services._CentralServices.Translator(Central.Instance)["RF.Manuell"];
            ID = "Manuell";
            Formula.Html = Sequences.YtEq() + Sequences.Plus(Sequences.Index("y", "t")) +
                           Sequences.Epsilont();
            Parameters.AddEW("Y");
            Parameters["Y"].periodicity = ParamPeriodicity.Yearly;
            Parameters["Y"].EditablePeriods = editable.positive;
        }

        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            return new LocalParam(arg);
        }


        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            // Example: if Y is 102 for this period and epsilon is 0.5, Y becomes 102.5.
            arg[sample, "Y"] = (double)arg.param["Y", sample.Period, ParamType.Double] + arg[sample, "epsilon"];
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            fc.Declare("@Y=$Yparam+@epsilon");
        }

        #region Nested type: LocalParam

        private class LocalParam : YProcessLocalParam
        {
            private readonly double[] y;

            public LocalParam(RFProcessArg arg) : base(arg)
            {
                // One entry per year up to MaxYears, so disp.Period must stay below MaxYears when
                // DrawSample indexes it.
                y = new double[arg.MaxYears];
                for (int i = 0; i < arg.MaxYears; i++)
                {
                    y[i] = (double)arg.param["Y", i, ParamType.Double];
                }
            }

            public override void DrawSample(IDispensation disp)
            {
                disp[Y] = y[disp.Period] + disp[epsilon];
            }
        }

        #endregion
    }
}
