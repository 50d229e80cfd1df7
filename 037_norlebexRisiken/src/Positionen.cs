/*
 * Holds a property identifier cast from its string name.
 */
using Evdavik;
using Evdavik.Properties;

namespace norlebex.Risiken
{
	static class Positionen
	{
		public static IDType<Prop> verbindlichkeitenBankenGesamt = (IDType<Prop>)"verbindlichkeitenBankenGesamt";
	}
}
