/*
 * Defines a repayment-free phase with an adjustable bonitaetsgrenze, default 11. Its setter
 * signals modification, and the phase is edited through FormABS.
 */
using teldarel.data;
using Evdavik.Documents;
using norlebex.uprofil;
using norlebex.Divers;

namespace norlebex.KreditSpiegel
	{
	public class PhaseABS : PhaseTilgungsfrei
		{
		protected double m_bonitaetsgrenze =  11;
		public PhaseABS()
			{

			}

		#region Properties
		public double bonitaetsgrenze
			{
			get { return m_bonitaetsgrenze; }
			set
				{
				m_bonitaetsgrenze = value;
				OnModified();
				}
			}

		public override IPhaseControl PhaseControl(BaseKredit k, IDocument doc)
			{
			return new FormABS();
			}

		#endregion Properties

		}
	}
