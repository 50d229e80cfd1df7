/*
 * Flags combine bitwise, so Ist | Plan equals 3.
 */
using System;

namespace norlebex.uprofil
{
	[Flags]
	public enum Jahresauswahl
	{
		None = 0x00, Ist = 0x01, Plan = 0x02, Compare = 0x04,
	}
}
