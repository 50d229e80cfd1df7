// Simulator of the risk-factor frame (026 RFFrame.CreateSimulator): the standard SimBase2 loop;
// the threaded factor inventory (drawn per thread by RFComponent) and the currencies simulated
// are kept for the frame's effects.
using Evdavik.Sim;
using Evdavik.Aggr;

namespace norlebex.Risikofaktor
{
	public class RFJahresabschluss : SimBase2
	{
		public RFJahresabschluss(SimSetup setup, IThreadedFaktoreninventar faktoren, string[] waehrungen) : base(setup)
		{
			Faktoren = faktoren;
			Waehrungen = waehrungen ?? new string[0];
		}

		public IThreadedFaktoreninventar Faktoren { get; }
		public string[] Waehrungen { get; }
	}
}
