namespace norlebex.KreditSpiegel
{
	using System;
	using System.Windows.Forms;

	using Evdavik.Documents;
	// using Evdavik.SimFoundation;
	using Evdavik.Sim;
	// using Evdavik.Summary;
	using Evdavik.Aggr;

	using teldarel.data;
	using norlebex.Divers;
	using norlebex.Risikofaktor;

	/// <summary>
	/// Derived phase for Mezzanine credit.
	/// </summary>
	public class PhaseMezzanine : PhaseTilgungsfrei
	{
		protected ZinsDefinition m_cashcoupon = null;
		protected double m_fremdkapitalanteil = 0;

		public override bool HasZinsReference(string zins)
		{
			// Both the base rate and the cash coupon are checked; the base result is combined
			// with a non-short-circuit or.
			return base.HasZinsReference(zins) | zins.Equals(CashCoupon.Varzins);
		}

		/// <summary>
		/// Create new instance.
		/// </summary>
		public PhaseMezzanine()
			: base()
		{
		}

		/// <summary>
		/// Process instruction.
		/// </summary>
		public override IPhaseControl PhaseControl(BaseKredit k, IDocument doc)
		{
			return new FormMezzanine();
		}

		/// <summary>
		/// Fetch or set cash coupon.
		/// </summary>
		public ZinsDefinition CashCoupon
		{
			get
			{
				// Created lazily with a 1% rate; unlike the other phases, no change handler is
				// attached to it here.
				if (m_cashcoupon == null)
					m_cashcoupon = new ZinsDefinition(0.01);
				return m_cashcoupon;
			}
			set
			{
				m_cashcoupon = value;
				// Only assigning a new definition raises the change notification; edits inside the
				// definition itself do not.
				OnModified();
			}
		}

		/// <summary>
		/// Fetch or set Fremdkapitalanteil.
		/// </summary>
		public double fremdkapitalanteil
		{
			get { return m_fremdkapitalanteil; }
			set { m_fremdkapitalanteil = value; OnModified(); }
		}

	} // PhaseMezzanine
} // namespace norlebex.KreditSpiegel
