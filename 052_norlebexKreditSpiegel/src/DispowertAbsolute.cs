using Evdavik.DropZone;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Value of one overdraft line to the bank over the loops of the restructuring second run (077
	/// SaniJahresabschluss; read back as "&lt;id&gt;_DispowertOhne/Mit" by Bewertung): a loop with a default
	/// in period a brings the discounted interest of the periods before a plus the recovery of the
	/// amount used in a; a loop without default brings the limit back (refinanced externally, or at
	/// the end of the remaining term rlz).
	/// </summary>
	public class DispowertAbsolute
	{
		public readonly string id;
		public readonly ILoopValue<double>[] IndexNormUebInanspruchnahme, IndexNormUebZinsaufwand;
		readonly double m_nominal, m_aushaftung, m_rlz;
		readonly Recovery m_recovery;
		readonly DiskontParam m_diskont;
		readonly double[] m_inanspruchnahme, m_zins;

		/// <summary>Sum of the loop values added so far.</summary>
		public double Total { get; private set; }

		public DispowertAbsolute(string id, int periods, double nominal, double aushaftung, Recovery recovery, DiskontParam diskont, double rlz)
		{
			this.id = id; m_nominal = nominal; m_aushaftung = aushaftung; m_recovery = recovery; m_diskont = diskont; m_rlz = rlz;
			IndexNormUebInanspruchnahme = new ILoopValue<double>[periods];
			IndexNormUebZinsaufwand = new ILoopValue<double>[periods];
			m_inanspruchnahme = new double[periods];
			m_zins = new double[periods];
		}

		/// <summary>Reads the used amount and the interest of every period of a loop.</summary>
		public void Update(int loop)
		{
			for (int p = 0; p < m_zins.Length; p++)
			{
				m_inanspruchnahme[p] = IndexNormUebInanspruchnahme[p]?.GetValue(loop) ?? 0.0;
				m_zins[p] = IndexNormUebZinsaufwand[p]?.GetValue(loop) ?? 0.0;
			}
		}

		/// <summary>A loop without default: the limit comes back, refinanced (umschuldung) or after the remaining term.</summary>
		public void AddValueOhneAusfall(bool umschuldung)
		{
			Total += umschuldung ? m_aushaftung : m_aushaftung / System.Math.Pow(1 + m_diskont.diskont[0], m_rlz);
		}

		/// <summary>A loop defaulting in period ausfall: discounted interest before it plus the recovery of the amount used then.</summary>
		public void AddValueMitAusfall(int ausfall)
		{
			double v = 0;
			for (int p = 0; p < ausfall && p < m_zins.Length; p++)
				v += m_zins[p] / m_diskont.diskontkum[p];
			if (ausfall < m_inanspruchnahme.Length)
				v += m_recovery.RecoveryRate(m_nominal) * m_inanspruchnahme[ausfall] / m_diskont.diskontkum[ausfall];
			Total += v;
		}
	}
}
