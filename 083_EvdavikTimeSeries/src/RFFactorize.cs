/*
 * Process that scales Y by a yearly factor. It gives R = Y × Faktor both when sampling directly
 * and as a formula.
 */
using System;
using Evdavik.Algebra;
using Evdavik.Destiny;
using Evdavik.Services;

namespace Evdavik.TimeSeries
{
    [XProcessAttribute("Faktorize", "Faktorisierung")]
    public class RFFactorize : RFXProcess
    {
        public override void Initialize()
        {
            label = _CentralServices.Translator(Central.Instance)["RF.Faktorize"];
            ID = "Faktorize";

            base.Initialize();

            var faktor = Parameters.AddNamed("Faktor", "Faktor");
            faktor.paramtype = ParamType.Double;
            faktor.periodicity = ParamPeriodicity.Yearly;
            faktor.StartPeriod = 0;
            faktor.EditablePeriods = editable.positive;

            // Faktor is Yearly, so DrawSampleX reads the value for the sample's period.
            Formula.Html = Sequences.VarTEq("R") + "Y * " + faktor.labelhtml;
        }

        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            arg[sample, "R"] = arg[sample, "Y"] * (double)arg.param["Faktor", sample.Period, ParamType.Double];
        }

        public override void CreateFormula(FormulaCoder fc)
        {
            // Because Faktor is Yearly, ReplaceParam turns "$Faktor" into a per-period variable
            // reference rather than a constant.
            fc.Declare("@R= @Y * $Faktor");
        }
    }
}
