namespace norlebex.KreditSpiegel
{
	using System;
	using System.Windows.Forms;

	using norlebex.Divers;
	using norlebex.Risikofaktor;
	using teldarel.data;
	using Evdavik.Documents;
	using Evdavik.Sim;
	
	/// <summary>
	/// Total end payment.
	/// </summary>
	public class PhaseSchluss : KreditPhase
	{
		protected double m_abloese = 0;
		protected double m_erlass = 0;
		protected bool m_final = false;
		protected double m_tilgung = 0;

		/// <summary>
		/// Create new instance.
		/// </summary>
		public PhaseSchluss() : base()
		{
			// A final settlement has zero length, so its total length and period length stay zero
			// and their setters ignore assignments.
			m_TotalLength = new DaySpan(0, 0, 0);
			m_PeriodLength = TotalLength;
			m_final = false;
		}

		/// <summary>
		/// Create object copy.
		/// </summary>
		public override KreditPhase Clone()
		{
			// Final is not copied, so a clone always starts as a non-final phase.
			return new PhaseSchluss() { TotalLength = this.TotalLength, PeriodLength = this.PeriodLength, Abloese = this.Abloese, Erlass = this.Erlass, Schlusstilgung = this.Schlusstilgung };
		}

		/// <summary>
		/// Process instruction.
		/// </summary>
		public override IPhaseControl PhaseControl(BaseKredit k, IDocument doc)
		{
			return new FormSchlusszahlung();
		}

		/// <summary>
		/// Compute residual debt at certain date.
		/// </summary>
		public override double Restschuld(PhaseAbsolute ph, DateTime at, ZinsParam z)
		{
			// Before the phase starts, or when this phase ends the credit, no debt remains.
			if (DateTime.Compare(at, ph.PhaseBegin) < 0 | Final)
				return 0; // before phase or after there are no debts

			// Example: previous debt 100, buy-out 30, waiver 20, final repayment 60 gives 0,
			// because the result is clamped at zero.
			return Math.Max(0, ph.RestschuldEndeVorphase - Abloese - Erlass - Schlusstilgung);
		}

		/// <summary>
		/// Compute total restructuring income during specified time interval.
		/// </summary>
		public override double Sanierungserloes(PhaseAbsolute ph, Interval interval, ZinsParam z, Kreditphasen.ErlassType types)
		{
			// Every amount falls on the phase start date; intervals that do not contain that date
			// get nothing.
			if (interval.Contains(ph.PhaseBegin))
				switch (types)
				{
					case Kreditphasen.ErlassType.Erlass: return Erlass;
					case Kreditphasen.ErlassType.Ablöse: return Abloese;
					case Kreditphasen.ErlassType.ErlassUndAblöse: return Abloese + Erlass;
					default: break;
				}
			return 0;
		}

		/// <summary>
		/// Split phase into two parts of given length.
		/// </summary>
		public override KreditPhase[] Split(PhaseAbsolute ph, DateTime at)
		{
			// A zero-length phase cannot be split, so this always returns null.
			return null;
		}

		/// <summary>
		/// Compute total repayment during certain time interval.
		/// </summary>
		public override double Tilgung(PhaseAbsolute ph, Interval interval, ZinsParam z)
		{
			// Repayment is capped at the previous debt, so with 40 owed and a final repayment of
			// 60 the result is 40.
			if (interval.Contains(ph.PhaseBegin))
				return Math.Min(ph.RestschuldEndeVorphase, Schlusstilgung);
			else
				return 0;
		}

		/// <summary>
		/// Compute total interest during specified time interval.
		/// </summary>
		public override double Zinsaufwand(PhaseAbsolute ph, Interval interval, ZinsParam z)
		{
			// No interest accrues in a zero-length phase.
			return 0;
		}

		/// <summary>
		/// Fetch or set Ablöse.
		/// </summary>
		public double Abloese
		{
			get { return m_abloese; }
			set { m_abloese = value; OnModified(); }
		}

		/// <summary>
		/// Fetch or set Erlass.
		/// </summary>
		public double Erlass
		{
			get { return m_erlass; }
			set { m_erlass = value; OnModified(); }
		}

		/// <summary>
		/// Fetch or set Endende des Kredits.
		/// </summary>
		public bool Final
		{
			get { return m_final; }
			set { m_final = value; OnModified(); }
		}

		public override DaySpan PeriodLength
		{
			get { return m_PeriodLength; }
			set { }
		}

		/// <summary>
		/// Fetch or set Schlusstilgung.
		/// </summary>
		public double Schlusstilgung
		{
			get { return m_tilgung; }
			set { m_tilgung = value; OnModified(); }
		}

		public override DaySpan TotalLength
		{
			get { return m_TotalLength; }
			set { }
		}

		/// <summary>
		/// Fetch or set Zinssatz.
		/// </summary>
		public override ZinsDefinition Zinssatz
		{
			// A new zero rate is returned on each read, and assignments are dropped.
			get { return new ZinsDefinition(0); }
			set { }
		}
	} // PhaseSchluss
} // namespace norlebex.KreditSpiegel
