/*
 * Turns an already sampled series Y into R by adding a user-entered yearly Summand for each period
 * from period 0 on. Initialize declares the Summand and the displayed formula, DrawSampleX does
 * the addition per sample, and CreateFormula emits the same rule as text.
 */
#region Using directives

using System;
using Evdavik.Algebra;
using static Evdavik.Central;
using Evdavik.Destiny;

#endregion

namespace Evdavik.TimeSeries
{
    [XProcess("Adding", "Konstante Addition")]
    public class RFSumming : RFXProcess
    {
        public override void Initialize()
        {
            label = Services._CentralServices.Translator(Central.Instance)["RF.Summand"];
            ID = "Adding";
            base.Initialize();
            RFParameter summand = Parameters.AddNamed("Summand", "Summand");
            summand.paramtype = ParamType.Double;
            summand.periodicity = ParamPeriodicity.Yearly;
            summand.StartPeriod = 0;
            summand.EditablePeriods = editable.positive;

            Formula.Html = Sequences.VarTEq("R") + "Y + " + summand.labelhtml;
        }

        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            // Example: Y of 3.0 with a Summand of 0.5 in this period gives R of 3.5.
            arg[sample, "R"] = arg[sample, "Y"] + (double)arg.param["Summand", sample.Period, ParamType.Double];
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            fc.Declare("@R= @Y + $Summand");
        }
    }
}
