using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Sim;

namespace norlebex.UWert
{
    /// <summary>
    /// abweichender Key von <see cref="Ctx"/>, weil der Ctx-Key
    /// für den DocMemberAccessor verbogen ist.
    /// </summary>
    public static class VC
    {
        #region Public Constants

        /// <summary>
        /// These keys carry the prefix "VC." so they stay apart from the Ctx keys.
        /// </summary>
        public static readonly DocMbr<UnternehmenswertParameter> UWPARAMETER = "VC.UWPARAMETER";
        public static readonly DocMbr<WachstumsParameter> WACHSTUM = "VC.WACHSTUM";
        
        public static readonly DocMbr<object> UWRESULTS = "VC.UWRESULTS";
        public static readonly DocMbr<IPeriodModification> EKMODIFIKATION = "VC.EKMODIFIKATION";

        /// <summary>
        /// The settings key named "cash" holds a double value.
        /// </summary>
        public static readonly SettingsKey<double> cash = "cash";

        #endregion
    }
}
