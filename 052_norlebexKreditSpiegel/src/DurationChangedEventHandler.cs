/*
 * Callback signature that receives the affected KreditPhase; IPhaseControl raises it as
 * DurationChanged.
 */
namespace norlebex.KreditSpiegel
{
    public delegate void DurationChangedEventHandler(KreditPhase ph);
}
