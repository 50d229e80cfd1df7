using Evdavik.Documents;
using Evdavik.Sim;
using Evdavik.Sim.Conditions;

namespace norlebex.KreditSpiegel
{
	/// <summary>Document and simulation-context members of the credit mirror.</summary>
	public static class KS
	{
		public static readonly DocMbr<Kreditinventar> Kredite = "NORLEBEX.Kredite";
		public static readonly DocMbr<DispoParameter> DispoParameter = "NORLEBEX.DispoParameter";
		public static readonly DocMbr<KreditrahmenParameter> KreditrahmenParameter = "NORLEBEX.Kreditrahmen";
		public static readonly DocMbr<AbstractIllquiditaet> Illiquiditaet = "NORLEBEX.Illiquiditaet";
		public static readonly DocMbr<double> MaxLimit = "NORLEBEX.MaxLimit";
		public static readonly DocMbr<Waehrungsabsicherungen> Waehrungsabsicherungen = "NORLEBEX.Waehrungsabsicherungen";
		public static readonly DocMbr<KreditPriorities> KreditePriorities = "NORLEBEX.KreditePriorities";
		/// <summary>The credit data of the simulated document (set by the frames).</summary>
		public static readonly SimContextMember<KreditDoc> KreditDoc = "KreditDoc";
	}
}

namespace norlebex.KreditSpiegel
{
	/// <summary>The order in which the credits are served (document member KS.KreditePriorities).</summary>
	public class KreditPriorities : System.Collections.Generic.List<KreditPriority>
	{
		/// <summary>The ranks themselves (the name 043 CreditStock reads them by).</summary>
		public System.Collections.Generic.List<KreditPriority> priorities => this;
	}
}
