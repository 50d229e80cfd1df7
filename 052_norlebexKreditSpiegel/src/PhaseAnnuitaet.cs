/*
 * Models an annuity phase: each period pays a constant rate that covers interest and repayment at
 * the fixed rate Zinssatz.Festzins. Tilgung and Zinsaufwand both rebuild the schedule from the
 * debt left at the end of the previous phase. Period length is measured on a 30/360 basis from the
 * phase start, and both methods sum the periods that fall into the requested interval. Split cuts
 * the phase in two at a date. Zinssatz is created lazily and forwards its change notifications.
 */
using System;
using teldarel.data;
using Evdavik.Documents;
using System.ComponentModel;
using norlebex.uprofil;
using norlebex.Divers;
using norlebex.Risikofaktor;

namespace norlebex.KreditSpiegel
	{
	public class PhaseAnnuitaet : KreditPhase
		{
		protected ZinsDefinition m_zins;
		/// <summary>
		/// default projection Perioden, differierend zu aktueller Kreditlaufzeit/tilgungsperiode
		/// </summary>
		public int ProjectionPeriods;
		#region KreditPhase Members
		public override KreditPhase Clone()
			{
			return new PhaseAnnuitaet()
				{
				TotalLength = TotalLength,
				PeriodLength = PeriodLength,
				ProjectionPeriods = ProjectionPeriods,
				Zinssatz = Zinssatz.Clone()
				};
			}
		public override IPhaseControl PhaseControl(BaseKredit k, IDocument doc)
			{
			return new FormAnnuitaet();
			}

		public int ProjectedPeriods()
			{
			// A positive ProjectionPeriods overrides the count derived from the phase length, so a
			// split-off piece can keep the original term's rate.
			if (ProjectionPeriods > 0) return ProjectionPeriods;
			return TotalPeriods();
			}

		/// <summary>
		/// For debt 1000, yearly rate 0.12, quarterly periods (0.25) and 4 periods, facint is 0.03
		/// and the rate is 1000 × 0.03 / (1 − 1.03^−4) ≈ 269.03.
		/// </summary>
		public static double RateProPeriode(double schuld, double zinssatz, double periodinyears, int numperiods)
			{

			double facint =  zinssatz * periodinyears;
			return schuld * facint/ (1- Math.Pow((1 + facint),-1*numperiods));
			}

		public override KreditPhase[] Split(PhaseAbsolute ph, DateTime at)
			{
			// A cut at or before the phase start leaves the phase whole.
			if (DateTime.Compare(at,ph.PhaseBegin) <= 0)
				return new KreditPhase[] {ph.Phase};
			DaySpan L1, L2;
			if (PrepareSplit(ph, at, out L1, out L2))
				{
				// Creating through GetType keeps subclasses such as PhaseAnnuitaetEnde in their
				// own type after a split.
				PhaseAnnuitaet tmp = (PhaseAnnuitaet)Activator.CreateInstance(GetType());
				PhaseAnnuitaet tmp2 = (PhaseAnnuitaet)Activator.CreateInstance(GetType());
				

				// The first piece keeps the full projected period count so its instalments match
				// the unsplit phase. The second leaves ProjectionPeriods at zero and derives its
				// count from its own length.
				tmp.ProjectionPeriods = ProjectedPeriods();
				tmp.TotalLength = L1;
				tmp2.TotalLength = L2;
				tmp.PeriodLength = PeriodLength;
				tmp2.PeriodLength = PeriodLength;
				tmp.Zinssatz = Zinssatz.Clone();
				tmp2.Zinssatz = Zinssatz.Clone();
				return new KreditPhase[] { tmp, tmp2 };
				}
			// Null is returned when PrepareSplit rejects the date.
			return null;
			}


		public override double Tilgung(PhaseAbsolute ph, Interval interval, ZinsParam z)
			{
			double periodlen = PeriodLength.Absolute("30/360", ph.PhaseBegin).LengthInYears;
			double facint =  Zinssatz.Festzins * periodlen;
			// A zero rate or zero-length period would make RateProPeriode divide by zero, so NaN
			// is returned first.
			if (facint == 0) return double.NaN; // invalid 0 denominator exception
			if (PeriodInMonths == 0) return 0;
			double rate = RateProPeriode(ph.RestschuldEndeVorphase, Zinssatz.Festzins, periodlen, ProjectedPeriods());
			// The first period's repayment is the rate minus interest on the full debt, and it
			// grows by 1 + facint each period. In the example above this gives 239.03, 246.20,
			// 253.59 and 261.19, summing to the debt.
			double bank = rate - facint * ph.RestschuldEndeVorphase;
			double s=0;
			foreach (KalenderInterval K in AbsoluteIntervals(ph))
				{
				// Repayment is counted in the interval that contains the period's end.
				if (interval.Contains(K.ende))
					s += bank;
				bank *= (1 + facint);
				}
			return s;
			}

		public override double Zinsaufwand(PhaseAbsolute ph, Interval interval, ZinsParam z)
			{
			double periodlen = PeriodLength.Absolute("30/360", ph.PhaseBegin).LengthInYears;
			double facint =  Zinssatz.Festzins * periodlen;
			if (facint == 0) return double.NaN; // invalid 0 denominator exception
			if (PeriodInMonths == 0) return 0;
			double rate = RateProPeriode(ph.RestschuldEndeVorphase, Zinssatz.Festzins, periodlen, ProjectedPeriods());
			double rate1 = rate - facint * ph.RestschuldEndeVorphase;
			double s = 0;
			foreach (KalenderInterval K in AbsoluteIntervals(ph))
				{
				// Interest is the rate minus that period's repayment, e.g. 30.00 for the first
				// period above. It is counted in the interval that contains the period's start.
				if (interval.Contains(K.anfang))
					s += (rate - rate1);
				rate1 *= (1 + facint);
				}
			return s;
			}



		#endregion KreditPhase Members

		#region Properties
		public override ZinsDefinition Zinssatz
			{
			get
				{
				// The default rate of 0.01 is created on first access and subscribed, so edits to
				// it reach OnZinsModified.
				if (m_zins == null)
					{
					m_zins = new ZinsDefinition(0.01);
					m_zins.PropertyChanged += new PropertyChangedEventHandler(OnZinsModified);
					}
				return m_zins;
				}
			set
				{
				// Unsubscribing with a new delegate instance works because delegates compare by
				// target and method. The setter raises OnModified even when given null.
				if (m_zins != null)
					m_zins.PropertyChanged -= new PropertyChangedEventHandler(OnZinsModified);
				m_zins = value;
				if (m_zins != null)
					m_zins.PropertyChanged += new PropertyChangedEventHandler(OnZinsModified);
				OnModified();
				}
			}



		#endregion Properties

		}
	}
