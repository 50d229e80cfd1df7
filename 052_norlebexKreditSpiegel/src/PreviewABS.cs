/*
 * Simulates, year by year, the sale of receivables against a plan sequence built from pl's items.
 * Action moves up to the nominal out of forderungenLuL and books interest on it, until Check finds
 * the rating figure past the threshold; from then on, later calls return years unchanged.
 */
namespace norlebex.KreditSpiegel
{
	using System.Windows.Forms;
	
	using norlebex.Divers;
	using norlebex.Risikofaktor;
	using teldarel.data;

	/// <summary>
	/// Calculation of effects of ABS Effekte.
	/// </summary>
	public class PreviewABS
	{
		protected bool aborted;
		protected int beginyear;
		protected double bonitaetsgrenze;
		protected int endyear;
		protected DispoKennzahl m_kennzahl;
		protected double MinForderungenLuL;
		protected double nominal;
		protected JASequence plcopy = null;
		protected Faktoreninventar rf;
		protected double[] yearshare;
		protected ZinsDefinition zins;

		public PreviewABS(Faktoreninventar rf, double nominal, double[] yearshare, double bonitaetsgrenze, ZinsDefinition zins, int beginyear, int endyear, Jahresabschluesse pl, DispoKennzahl kennzahl)
		{
			this.nominal = nominal;
			this.yearshare = yearshare;
			this.rf = rf;
			this.zins = zins;
			this.bonitaetsgrenze = bonitaetsgrenze;
			this.aborted = false;
			this.endyear = endyear;
			this.beginyear = beginyear;
			this.m_kennzahl = kennzahl;

			plcopy = new JASequenceAlternativeManager("copy", pl.ItemArray, 0, null).Sequence;
		}

		public Jahresabschluss Action(int year)
		{
			if (!(year > endyear || year < beginyear || aborted))
			{
				if (Check(plcopy[year]))
				{
					aborted = true;
				}
				else
				{
					// The quantum is the nominal capped by the receivables and floored at zero:
					// nominal 500 against receivables 300 gives 300.
					double QuantumABS = System.Math.Max(0, System.Math.Min(nominal, plcopy[year]["forderungenLuL"]));
					if (QuantumABS > 0)
					{
						plcopy[year]["forderungenLuL"] -= QuantumABS;
						if (year == beginyear)
							plcopy[year]["liquideMittel"] += QuantumABS;

						double kz = zins.Erwartungswert(rf, year);
						double vorVD = plcopy[year]["verbindlichkeitenBanken"];
						// yearshare is indexed by the year value itself, so it must reach index
						// endyear.
						plcopy[year]["zinsaufwendungenDispo"] += kz * QuantumABS * yearshare[year];
					}
				}
			}
			return plcopy[year];
		}

		public bool Check(Jahresabschluss jahr)
		{
			// The figure is read from the previous year; with GrossesRatingIsAAA a value below the
			// threshold stops the sale, otherwise a value above it does.
			if (m_kennzahl.GrossesRatingIsAAA)
				return jahr.Vorjahr[m_kennzahl.member] < bonitaetsgrenze;
			return jahr.Vorjahr[m_kennzahl.member] > bonitaetsgrenze;
		}
	} // PreviewABS
} // namespace norlebex.KreditSpiegel
