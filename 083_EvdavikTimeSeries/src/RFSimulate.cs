/*
 * Chooses one of two simulations for the Risikofaktor in arg and packages the outcome as Findings.
 * If the factor depends on others, RFSimulationAll runs over all defined factors; otherwise
 * RFSimulation runs its chain alone. NegPeriods is taken from the chosen simulation's periods.
 */
using System;
using System.Linq;

using Evdavik.Sim;

using Evdavik.DropZone;
using Evdavik.Collections;
using Evdavik.Destiny;

namespace Evdavik.TimeSeries
{
	public class RFSimulate : Risikofaktor.IRFSimulate
	{
		#region IRFSimulate Members

		public Findings Simulate(Risikofaktor.RFTempResults.SimArg arg, double[] niveau, string[] requests, Risikofaktor[] defs,
			out int NegPeriods)
		{
			if (arg.Risikofaktor.DependsFrom().Any())
			{
				RFSimulationAll simAll = new RFSimulationAll(arg.id, arg.niveau, arg.EWNames, TSSetup.Definitions.Faktoren);
				NegPeriods = simAll.periods.NegPeriods;
				return RunSimulation(simAll, arg.id);
			}
			RFSimulation sim = new RFSimulation(arg.id, arg.Chain, arg.Parameter, arg.niveau, arg.EWNames);
			NegPeriods = sim.periods.NegPeriods;
			return RunSimulation(sim, arg.id);
		}

		#endregion

		private Findings RunSimulation(IRFSimulation sim, string rfid)
		{
			// Measures the wall-clock time of Run only. The loops value of 10000 matches the
			// simulations' loop constant.
			DateTime start = DateTime.Now;
			sim.Run();
			TimeSpan runtime = DateTime.Now - start;
			Findings findings = new Findings();
			findings.AddResults(sim.ergebnisse);
			findings.MaxAlternatives = 1;
			findings.MaxPeriods = FormRFProcess.T;
			findings.loops = 10000;
			findings.runtime = runtime;
			return findings;
		}
	}

}
