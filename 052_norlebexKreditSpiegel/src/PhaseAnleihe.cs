/*
 * Declares PhaseAnleihe as a PhaseTilgungsfrei subtype without any added members.
 */
namespace norlebex.KreditSpiegel
	{
	public class PhaseAnleihe : norlebex.KreditSpiegel.PhaseTilgungsfrei
		{

		}
	}
