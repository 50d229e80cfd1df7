/*
 * Carries a phase together with its credit, their start dates and the debt remaining before the
 * phase.
 */
using System;


namespace norlebex.KreditSpiegel
	{
	public struct PhaseAbsolute
		{
		public DateTime KreditBegin;
		public DateTime PhaseBegin;
		public KreditPhase Phase;
		public BaseKredit Kredit;
		double m_REV;
		
		public double RestschuldEndeVorphase { 
			get { return m_REV; }
			set { m_REV = value; }
			}
		}

	}
