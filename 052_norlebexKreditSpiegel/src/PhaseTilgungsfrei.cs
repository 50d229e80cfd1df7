namespace norlebex.KreditSpiegel
{
	using System.Windows.Forms;

	using norlebex.Divers;
	using norlebex.Risikofaktor;
	using teldarel.data;
	using Evdavik.Documents;

	/// <summary>
	/// Interest free phase.
	/// </summary>
	public class PhaseTilgungsfrei : KreditPhase
	{
		protected ZinsDefinition m_zins = null;
		protected bool m_Zinszahlung = false;

		public override KreditPhase Clone()
		{
			return new PhaseTilgungsfrei() { TotalLength = this.TotalLength, PeriodLength = this.PeriodLength, Zinssatz = this.Zinssatz.Clone(), Zinszahlung = this.Zinszahlung };
		}

		/// <summary>
		/// Process instruction.
		/// </summary>
		public override IPhaseControl PhaseControl(BaseKredit k, IDocument doc)
		{
			return new FormTilgungsfrei();
		}

		/// <summary>
		/// Get relative length intervals.
		/// </summary>
		public override DaySpan[] RelativeIntervals()
		{
			// Without periodic interest payment, the whole phase forms a single interval.
			if (Zinszahlung)
				return base.RelativeIntervals();

			return new DaySpan[] { TotalLength };
		}

		/// <summary>
		/// Split phase into two parts of given length.
		/// </summary>
		public override KreditPhase[] Split(PhaseAbsolute ph, System.DateTime at)
		{
			DaySpan l, r;
			if (PrepareSplit(ph, at, out l, out r))
			{
				PhaseTilgungsfrei pl = new PhaseTilgungsfrei(), pr = new PhaseTilgungsfrei();
				pl.TotalLength = l;
				pr.TotalLength = r;
				pl.PeriodLength = PeriodLength;
				pr.PeriodLength = PeriodLength;
				pl.Zinssatz = Zinssatz.Clone();
				pr.Zinssatz = Zinssatz.Clone();
				pl.Zinszahlung = Zinszahlung;
				pr.Zinszahlung = Zinszahlung;
				return new KreditPhase[] { pl, pr };
			}
			return null;
		}

		/// <summary>
		/// Compute total repayment during certain time interval.
		/// </summary>
		public override double Tilgung(PhaseAbsolute ph, Interval interval, ZinsParam z)
		{
			return 0;
		}

		/// <summary>
		/// Compute total interest during specified time interval.
		/// </summary>
		public override double Zinsaufwand(PhaseAbsolute ph, Interval interval, ZinsParam z)
		{
			double res = 0;
			if (Zinszahlung)
			{
				// Zinszahlung bei jedem Zinssatztermin
				foreach (KalenderInterval part in AbsoluteIntervals(ph))
				{
					if (interval.Contains(part.ende))
					{
						// Each payment uses the debt at the phase start, because nothing is repaid
						// in this phase.
						res += part.LengthInYears * z.ZinsEWAt(Zinssatz, part.anfang, ph.Kredit.anfang) * ph.RestschuldEndeVorphase;
					}
				}
			}
			else
			{
				// Zinskumulierung über Phase mit Zinszahlung am Phasenende
				KalenderInterval[] parts = AbsoluteIntervals(ph);
				// Accumulated interest is booked only in the interval containing the phase end.
				if (!interval.Contains(parts[parts.Length - 1].ende))
					return res;
				else
				{
					double gesLaenge = 0;
					foreach (KalenderInterval i in parts)
						gesLaenge += i.LengthInYears;
					// The rate at the phase start applies to the whole length with simple
					// interest. Example: 2 years at 5% on 1000 gives 100.
					return gesLaenge * z.ZinsEWAt(Zinssatz, parts[0].anfang, ph.Kredit.anfang) * ph.RestschuldEndeVorphase;
				}
			}
			return res;
		}

		#region member
		public override ZinsDefinition Zinssatz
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

		/// <summary>
		/// Fetch or set Zinszahlung.
		/// </summary>
		public bool Zinszahlung
		{
			get { return m_Zinszahlung; }
			set { m_Zinszahlung = value; OnModified(); }
		}
		#endregion
	} // PhaseTilgungsfrei
} // namespace norlebex.KreditSpiegel
