namespace norlebex.Risiken
{
    /// <summary>Risikowertbeitrag: the value-contribution classes of the relevance scale (limits in % of the base and as amounts).</summary>
    public class FormRWB : RelevanzSkala
    {
    }
}
