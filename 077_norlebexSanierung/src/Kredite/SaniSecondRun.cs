/*
 * Carries the fixed inputs of the second restructuring run. SecondRunComponent builds it and
 * stores it in the simulation context, and SaniJahresabschluss reads its fields. The constructor
 * reads the restructuring parameters and the AC parameters from the document and builds one
 * Risikomengen per alternative, each sized by that alternative's plan-period count.
 */
using norlebex.UWert;
using Evdavik.Aggr;
using Evdavik.BaseData;
using Evdavik.Documents;
using Evdavik.Sim;

namespace norlebex.Sanierung.Kredite
{
	public class SaniSecondRun
	{
		//------------------------------------------------------------

		internal readonly string m_abortcondition;

		/// <summary>
		/// One entry per alternative. SaniJahresabschluss binds each to simulation results before
		/// reading multi-year risk quantities.
		/// </summary>
		internal readonly Risikomengen[] m_ekb;

		/// <summary>
		/// Passed on to each DispowertAbsolute.
		/// </summary>
		internal readonly double m_rlz;

		internal readonly WACC m_wacc;

		internal readonly double m_wachstumsrate2;

		internal readonly Wertaenderungen m_wertaenderungen;

		internal readonly SaniParameter m_sp;
		//------------------------------------------------------------

		public SaniSecondRun(SimSetup setup, UWDocument uw, WACC wacc, Wertaenderungen wertaenderungen, double wachstumsrate2, string abortcondition, double rlz)
		{
			m_ekb = new Risikomengen[2];
			m_wacc = wacc;
			m_wertaenderungen = wertaenderungen;
			m_wachstumsrate2 = wachstumsrate2;
			m_abortcondition = abortcondition;
			m_rlz = rlz;

			SaniData sd = uw.doc.Get<SaniData>(Sani.Data);
			m_sp = sd.SaniParameter;

			ACParam lp = uw.doc.Get<ACParam>(SimResult.AC);

			for (int i = 0; i < 2; ++i)
				m_ekb[i] = new Risikomengen(uw.UWParameter, uw.Wachstum, null,
					setup.Alternative[i].PlanPeriods.Length, lp);
		}
	} // class SaniSecondRun
} // namespace norlebex.Sanierung.Kredite
