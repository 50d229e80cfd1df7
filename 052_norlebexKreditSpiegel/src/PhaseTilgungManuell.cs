/*
 * Models a credit phase whose repayment per period comes from the array tilgungmanuell, which the
 * TotalLength and PeriodLength setters keep sized to TotalPeriods(). Tilgung and Zinsaufwand both
 * walk the phase's absolute intervals and reduce the outstanding debt by each period's entry,
 * capped at the remaining balance, so the two results stay consistent. Interest for a period is
 * charged on the balance before that period's repayment. Clone and Split rely on those setters
 * having allocated the target arrays before entries are copied in.
 */
namespace norlebex.KreditSpiegel
{
	using System;
	using System.Windows.Forms;
	
	using norlebex.Divers;
	using norlebex.Risikofaktor;
	using teldarel.data;
	using Evdavik.Documents;

	/// <summary>
	/// Phase with manually given repayments.
	/// </summary>
	public class PhaseTilgungManuell : KreditPhase
	{
		protected ZinsDefinition m_zins = null;
		public double[] tilgungmanuell = null;

		/// <summary>
		/// Create new instance.
		/// </summary>
		public PhaseTilgungManuell()
			: base()
		{
		}

		/// <summary>
		/// Create object copy.
		/// </summary>
		public override KreditPhase Clone()
		{
			PhaseTilgungManuell ret = new PhaseTilgungManuell() { TotalLength = this.TotalLength, PeriodLength = this.PeriodLength, zins = this.zins.Clone() };
			// The initializer's TotalLength and PeriodLength setters have already allocated
			// ret.tilgungmanuell, so the entries are copied into that array.
			Array.Copy(tilgungmanuell, ret.tilgungmanuell, tilgungmanuell.Length);
			return ret;
		}

		/// <summary>
		/// Process instruction.
		/// </summary>
		public override IPhaseControl PhaseControl(BaseKredit k, IDocument doc)
		{
			return new FormTilgungManuell();
		}

		/// <summary>
		/// Split phase into two parts of given length.
		/// </summary>
		public override KreditPhase[] Split(PhaseAbsolute ph, DateTime at)
		{
			DaySpan l, r;
			if (PrepareSplit(ph, at, out l, out r))
			{
				PhaseTilgungManuell pl = new PhaseTilgungManuell(), pr = new PhaseTilgungManuell();
				pl.TotalLength = l;
				pr.TotalLength = r;
				pl.PeriodLength = PeriodLength;
				pr.PeriodLength = PeriodLength;

				pl.zins = zins.Clone();
				pr.zins = zins.Clone();

				Array.Copy(tilgungmanuell, pl.tilgungmanuell, pl.tilgungmanuell.Length);
				// The left part takes the first pl.tilgungmanuell.Length entries and the right
				// part the ones after them; six entries split into four and two periods give
				// entries 0 to 3 and 4 to 5.
				Array.Copy(tilgungmanuell, pl.tilgungmanuell.Length, pr.tilgungmanuell, 0, pr.tilgungmanuell.Length);
				return new KreditPhase[] { pl, pr };
			}
			return null;
		}

		/// <summary>
		/// Compute total repayment during certain time interval.
		/// </summary>
		public override double Tilgung(PhaseAbsolute ph, Interval interval, ZinsParam z)
		{
			double res = 0;
			double rest = ph.RestschuldEndeVorphase;

			int i = 0;
			if (tilgungmanuell == null || tilgungmanuell.Length == 0)
				return 0;
			foreach (KalenderInterval part in AbsoluteIntervals(ph))
			{
				// Each period repays its entry but at most the remaining debt: rest 100 with
				// entries 30, 50, 40 yields 30, 50, then 20. Rest drops for every period, even
				// those whose end lies outside the interval.
				double till = Math.Min(tilgungmanuell[i], rest);
				if (interval.Contains(part.ende))
					res += till;
				rest -= till; //komponierter tilgungsplan

				i++;
				// Periods beyond the array's last entry repay nothing, so the loop ends here.
				if (i >= tilgungmanuell.Length)
					return res;
			}
			return res;
		}

		/// <summary>
		/// Compute total interest during specified time interval.
		/// </summary>
		public override double Zinsaufwand(PhaseAbsolute ph, Interval interval, ZinsParam z)
		{
			double res = 0;
			double rest = ph.RestschuldEndeVorphase;

			int i = 0;
			foreach (KalenderInterval part in AbsoluteIntervals(ph))
			{
				// Interest in arrears on the balance before this period's repayment is subtracted.
				if (interval.Contains(part.ende))
				{
					//Hier: nachschäsig
					res += part.LengthInYears * z.ZinsEWAt(zins, part.anfang, ph.Kredit.anfang) * rest;
				}
				//komponierter tilgungsplan:
				if (tilgungmanuell != null && i < tilgungmanuell.Length)
					rest -= Math.Min(tilgungmanuell[i], rest);
				i++;
			}
			return res;
		}

		public override DaySpan PeriodLength
		{
			get { return m_PeriodLength; }
			set
			{
				base.PeriodLength = value;
				// Resizing keeps the leading entries and zero-pads or truncates the rest: entries
				// 10, 20, 30 resized to five periods give 10, 20, 30, 0, 0.
				double[] nt = new double[TotalPeriods()];
				if (tilgungmanuell != null)
					Array.Copy(tilgungmanuell, nt, Math.Min(tilgungmanuell.Length, nt.Length));
				tilgungmanuell = nt;
			}
		}

		public override DaySpan TotalLength
		{
			get { return base.TotalLength; }
			set
			{
				base.TotalLength = value;
				double[] nt = new double[TotalPeriods()];
				if (tilgungmanuell != null)
					Array.Copy(tilgungmanuell, nt, Math.Min(tilgungmanuell.Length, nt.Length));
				tilgungmanuell = nt;
			}
		}

		/// <summary>
		/// Fetch or set Zinssatz.
		/// </summary>
		public ZinsDefinition zins
		{
			get
			{
				if (m_zins == null)
				{
					m_zins = new ZinsDefinition(0.01);
					m_zins.PropertyChanged += OnZinsModified;
				}
				return m_zins;
			}
			// Moving the handler from the old rate to the new one means only changes to the
			// current rate raise OnZinsModified.
			set
			{
				if (m_zins != null)
					m_zins.PropertyChanged -= OnZinsModified;
				m_zins = value;
				if (m_zins != null)
					m_zins.PropertyChanged += OnZinsModified;
				OnModified();
			}
		}

		public override ZinsDefinition Zinssatz
		{
			get
			{
				return zins;
			}
			set
			{
				zins = value;
			}
		}
	} // PhaseTilgungManuell
} // namespace norlebex.KreditSpiegel
