/*
 * Runs the simulation for all risk factors in one pass and packs the results into Findings. The
 * factor IDs, stacked levels and EWNames come from arg, the factor list comes from
 * TSSetup.Definitions.Faktoren, and the elapsed wall-clock time is recorded as the runtime.
 */
using Evdavik.Distribution;
// using Evdavik.Financial;
using Evdavik.Fluctuation;
// using Evdavik.Money;
using Evdavik.Sim;
// using Evdavik.SimFoundation;
using Evdavik.TimeSeries;
using Evdavik.TimeSeries.Data;
// using Evdavik.TimeSeries.Root;
// using Evdavik.Total;
using System;
// using Evdavik.TimeSeries.Engine;
using Evdavik;
using Evdavik.Basics;

namespace norlebex.Risikofaktor
{
	using Risikofaktor = Evdavik.TimeSeries.Risikofaktor;

	public class RFSimulateAll : Risikofaktor.IRFSimulate
	{
		public Evdavik.Sim.Findings Simulate(Risikofaktor.RFTempResults.SimArg arg, double[] niveau, string[] requests, Risikofaktor[] defs, out int NegPeriods)
		{
			System.DateTime start = System.DateTime.Now;
			var faktoren = arg.id;
			var niveaustapel = arg.niveau;

			var def = new RFSimulationAllItems(faktoren, niveaustapel, arg.EWNames, TSSetup.Definitions.Faktoren);
			def.Run();

			var diff = System.DateTime.Now - start;

			Findings findings = new Findings();
			findings.AddResults(def.ergebnisse);
			// Each call reports one alternative, FormRFProcess.T periods and a fixed loop count of
			// 10000.
			findings.MaxAlternatives = 1;
			findings.MaxPeriods = FormRFProcess.T;
			findings.loops = 10000;
			findings.runtime = diff;
			// NegPeriods is taken from the periods of the finished run.
			NegPeriods = def.periods.NegPeriods;
			return findings;
		}
	}
}
