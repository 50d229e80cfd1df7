/*
 * Abstract base describing how balance-sheet positions, named by the string properties, relate to
 * non-dispositive liabilities and interest; derived classes supply the amounts, the claim of read
 * positions and a formula text.
 */
using Evdavik.Properties;
using teldarel.data;

namespace norlebex.KreditSpiegel
{
	public abstract class JARelation
	{
		public string liquideMittelAusgleich { get; set; }
		public string verbindlichkeitenAusgleich { get; set; }
		public string zinsaufwand { get; set; }
		public string langfristig { get; set; }
		public string kurzfristig { get; set; }
		public string anleihen { get; set; }

		public abstract double NonDispoVerbindlichkeiten { get; }
		public abstract double NonDispoZinsaufwand { get; }
		public abstract void ClaimNDVE(EffectedPositions ep);
		public abstract string NonDispoVerbindlichkeitenExternFormula();
		public virtual double NonDispoVerbindlichkeitenExtern(teldarel.data.Jahresabschluss j) { return NonDispoVerbindlichkeiten; }
	}
}
