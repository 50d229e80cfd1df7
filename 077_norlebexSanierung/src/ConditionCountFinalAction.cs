namespace norlebex.Sanierung
{
    /// <summary>Per-thread final count of a condition; SaniConditionCountCombo reserves a table of them (m_threads) but counts in its own Action.</summary>
    public class ConditionCountFinalAction { }
}
