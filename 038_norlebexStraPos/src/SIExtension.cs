/*
 * Registers the BSC extension with the host. It declares the inventory as a document member and
 * the "Strategien" config file of type Strategien, and it offers two static switches.
 */
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.StraPos
{
	[ExtensionAttribute("BSC", "Strategische Positionierung (BSC)")]
	[ConfigFile(Katalog.Default, "Strategien", typeof(Strategien))]
	public class SIExtension : Extension
	{
		public SIExtension()
		{
			// Registers the inventory as document member "NORLEBEX.SI", the key the nodes read.
			AddSpecification(new MemberSpecification("NORLEBEX.SI", typeof(Strategieinventar), "strategieinventar"));
		}

		/// <summary>
		/// These switches are static properties, so one value holds for the whole process and not
		/// per document.
		/// </summary>
		[ExternalSwitchAttribute("Strategiedimensionen Hinzufügen/Entfernen")]
		public static bool AddStrategieDimensionen { get; set; }

		[ExternalSwitchAttribute("Ursache/Wirkung anzeigen")]
		public static bool UrsacheWirkung { get; set; }
	}
}
