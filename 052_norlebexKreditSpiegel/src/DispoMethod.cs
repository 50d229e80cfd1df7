/*
 * Lists three selectable methods, Zins, Proportional and Absolute, numbered 0 to 2.
 */
using norlebex.uprofil;

namespace norlebex.KreditSpiegel
{
    public enum DispoMethod
	{
		Zins,
		Proportional,
		Absolute
	}
}
