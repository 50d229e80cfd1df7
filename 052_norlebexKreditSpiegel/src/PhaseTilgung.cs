namespace norlebex.KreditSpiegel
{
	using System;
	using System.Windows.Forms;

	using norlebex.Divers;
	using norlebex.Risikofaktor;
	using teldarel.data;
	using Evdavik.Documents;

	/// <summary>
	/// Phase with direct repayments.
	/// </summary>
	public class PhaseTilgung : KreditPhase
	{
		protected double m_tilgung = 0;
		protected ZinsDefinition m_zins = null;

		/// <summary>
		/// Create new instance.
		/// </summary>
		public PhaseTilgung() : base()
		{
		}

		/// <summary>
		/// Create object copy.
		/// </summary>
		public override KreditPhase Clone()
		{
			// The rate is cloned so the copy and the original do not share a definition or its
			// change handler.
			return new PhaseTilgung() { TotalLength = this.TotalLength, PeriodLength = this.PeriodLength, Zinssatz = this.Zinssatz.Clone(), tilgungsbetrag = this.tilgungsbetrag };
		}

		/// <summary>
		/// Process instruction.
		/// </summary>
		public override IPhaseControl PhaseControl(BaseKredit k, IDocument doc)
		{
			return new FormTilgung();
		}

		/// <summary>
		/// Split phase into two parts of given length.
		/// </summary>
		public override KreditPhase[] Split(PhaseAbsolute ph, DateTime at)
		{
			DaySpan l, r;
			if (PrepareSplit(ph, at, out l, out r))
			{
				// Both halves repay the same amount per period; the schedule is not divided
				// between them.
				PhaseTilgung pl = new PhaseTilgung(), pr = new PhaseTilgung();
				pl.TotalLength = l;
				pr.TotalLength = r;
				pl.PeriodLength = PeriodLength;
				pr.PeriodLength = PeriodLength;
				pl.Zinssatz = Zinssatz.Clone();
				pr.Zinssatz = Zinssatz.Clone();
				pl.tilgungsbetrag = tilgungsbetrag;
				pr.tilgungsbetrag = tilgungsbetrag;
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
			// Debt is stepped through every period, even those outside the interval, so that
			// in-interval periods see the correct remaining balance.
			foreach (KalenderInterval part in AbsoluteIntervals(ph))
			{
				// Example: 250 owed at 100 per period gives 100, 100, 50, then 0.
				double till = Math.Min(tilgungsbetrag, rest);
				if (interval.Contains(part.ende))
					res += till;
				rest -= till; //komponierter tilgungsplan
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
			foreach (KalenderInterval part in AbsoluteIntervals(ph))
			{
				// Interest is paid in arrears, on the balance before this period's repayment, and
				// counted in the interval holding the period end.
				if (interval.Contains(part.ende))
				{
					//Hier: nachschäsig
					res += part.LengthInYears * z.ZinsEWAt(Zinssatz, part.anfang, ph.Kredit.anfang) * rest;
				}
				//komponierter tilgungsplan:
				rest -= Math.Min(tilgungsbetrag, rest);
			}
			return res;
		}

		/// <summary>
		/// Fetch or set Tilgungsbetrag.
		/// </summary>
		public double tilgungsbetrag
		{
			get { return m_tilgung; }
			set { m_tilgung = value; OnModified(); }
		}

		/// <summary>
		/// Fetch or set Zinssatz.
		/// </summary>
		public override ZinsDefinition Zinssatz
		{
			get
			{
				if (m_zins == null)
				{
					m_zins = new ZinsDefinition(0.01);
					// The phase subscribes to the rate so edits inside it mark the phase as
					// modified.
					m_zins.PropertyChanged += OnZinsModified;
				}
				return m_zins;
			}
			set
			{
				// Unsubscribes from the old rate so it no longer reaches this phase.
				if (m_zins != null)
					m_zins.PropertyChanged -= OnZinsModified;
				m_zins = value;
				if (m_zins != null)
					m_zins.PropertyChanged += OnZinsModified;
				OnModified();
			}
		}
	} // PhaseTilgung
} // namespace norlebex.KreditSpiegel
