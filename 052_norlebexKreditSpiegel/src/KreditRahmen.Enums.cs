using Evdavik;
using Evdavik.Controls;

namespace norlebex.KreditSpiegel
{
    /// <summary>
    /// OperationType, nicht vermengen mit Operation aus Evdavik.Aggr
    /// </summary>
    public enum OperationType
    {
        /// <summary>
        /// Keine Operation
        /// </summary>
        None,

        /// <summary>
        /// Minimumbildung
        /// </summary>
        Min,

        /// <summary>
        /// Maximumbildung
        /// </summary>
        Max,

        /// <summary>
        /// Summenbildung
        /// </summary>
        Sum
    }

    /// <summary>
    /// MaxKreditrahmenStyle für Dispopotential-Kreditrahmen
    /// </summary>
    public enum MaxKreditrahmenStyle
    {
        /// <summary>
        /// Default Operation min(n1, n2) - max(0, GJ_MaxRahmen)
        /// </summary>
        MaxAll,

        /// <summary>
        /// Ohne abzug langfristiger Verpflichtungen max(n1 - GJ_LangfristigeBankverbindlichkeiten, 0) + min(n2, m3)
        /// </summary>
        MaxExceptLong,

        /// <summary>
        /// Max Dispokredit, bei offenen Dispo Darlehen basiert optional auf einem Prozentsatz, einer absoluten Zahl
        /// </summary>
        MaxDispo,

        /// <summary>
        /// Styles of older files (TestNotOnlyKK / TestOnlyKK); the credit line is the formula value.
        /// </summary>
        KKFaktorUntergrenzePlusOberZielreserveOberLiqReserve,
        KKFaktorObergrenzePlusOberZielreserveOberLiqReserve
    }
}
