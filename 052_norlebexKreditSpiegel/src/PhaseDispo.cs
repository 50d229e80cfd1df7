/*
 * Models an overdraft phase that never repays: Tilgung is always 0, and interest is charged on the
 * debt left at the end of the previous phase. It holds a normal rate zins, also exposed as
 * Zinssatz, and a second rate uezins. Both rates are created lazily at 0.01 and wired to
 * OnZinsModified. It also holds a Gewicht value. The length is fixed, and the phase is edited
 * through FormDispo.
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
	public class PhaseDispo : KreditPhase
		{
		protected double m_gewicht;
		protected ZinsDefinition m_zins;
		protected ZinsDefinition m_uezins;
		#region KreditPhase Members
		public override KreditPhase Clone()
			{
			return new PhaseDispo()
				{
				TotalLength = TotalLength,
				PeriodLength = PeriodLength,
				zins = zins.Clone(),
				uezins = uezins.Clone(),
				Gewicht = Gewicht
				};
			}
		public override bool HasZinsReference(string zins)
			{
			// The non-short-circuit | evaluates both checks. A reference is also reported when the
			// name equals the uezins variable rate.
			return base.HasZinsReference(zins)
				| zins.Equals (uezins.Varzins);
			}
		public override IPhaseControl PhaseControl(BaseKredit k, IDocument doc)
			{
			return new FormDispo(doc);
			}

		public override KreditPhase[] Split(PhaseAbsolute ph, DateTime at)
			{
			// A cut at or before the phase start keeps the phase whole. Otherwise both pieces get
			// the lengths from PrepareSplit and a copy of zins.
			if (DateTime.Compare(at,ph.PhaseBegin) <= 0)
				return new KreditPhase[] {ph.Phase};
			DaySpan L1, L2;
			if (PrepareSplit(ph, at, out L1, out L2))
				{
				PhaseDispo tmp = new PhaseDispo();
				PhaseDispo tmp2 = new PhaseDispo();
				tmp.TotalLength = L1;
				tmp2.TotalLength = L2;
				tmp.PeriodLength = PeriodLength;
				tmp2.PeriodLength = PeriodLength;
				tmp.zins = zins.Clone();
				tmp2.zins = zins.Clone();
				return new KreditPhase[] { tmp, tmp2 };
				}
			return null;
			}


		public override double Tilgung(PhaseAbsolute ph, Interval @int, ZinsParam z)
			{
			return 0;
			}

		public override double Zinsaufwand(PhaseAbsolute ph, Interval @int, ZinsParam z)
			{
			double zinsen = 0;
			foreach (KalenderInterval kalzini in AbsoluteIntervals(ph))
				{
				// Each calendar interval ending inside the requested interval adds its length in
				// years times the rate z.ZinsEWAt yields for zins at its start, times the debt.
				// For example, 0.25 years at 8% on 10000 adds 200.
				if (@int.Contains(kalzini.ende))
					{
					zinsen += kalzini.LengthInYears * z.ZinsEWAt(zins, kalzini.anfang, ph.Kredit.anfang) * ph.RestschuldEndeVorphase;
					}
				}
			return zinsen;
			}

		#endregion KreditPhase Members

		#region Properties
		public double Gewicht
			{
			get { return m_gewicht; }
			set
				{
				// Unlike the rate setters, this setter raises no OnModified.
				m_gewicht = value;
				}
			}
		public override DaySpan TotalLength
			{
			get
				{
				// The length is always DaySpan(100, 0, 0), and assignments have no effect,
				// including those made by Clone and Split.
				return new DaySpan(100, 0, 0);
				}
			set
				{
				}
			}

		public ZinsDefinition uezins
			{
			get
				{
				if (m_uezins == null)
					{
					m_uezins = new ZinsDefinition(0.01);
					m_uezins.PropertyChanged += new PropertyChangedEventHandler(OnZinsModified);
					}
				return m_uezins;
				}
			set
				{
				if (m_uezins != null)
					m_uezins.PropertyChanged -= new PropertyChangedEventHandler(OnZinsModified);
				m_uezins = value;
				if (m_uezins != null)
					m_uezins.PropertyChanged += new PropertyChangedEventHandler(OnZinsModified);
				OnModified();
				}
			}


		public ZinsDefinition zins
			{
			get
				{
				if (m_zins == null)
					{
					m_zins = new ZinsDefinition(0.01);
					m_zins.PropertyChanged += new PropertyChangedEventHandler(OnZinsModified);
					}
				return m_zins;
				}
			set
				{
				if (m_zins != null)
					m_zins.PropertyChanged -= new PropertyChangedEventHandler(OnZinsModified);
				m_zins = value;
				if (m_zins != null)
					m_zins.PropertyChanged += new PropertyChangedEventHandler(OnZinsModified);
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
				// Zinssatz and zins share one backing field, so setting either re-wires the same
				// notifications.
				zins = value;
				}
			}
		#endregion Properties

		}
	}
