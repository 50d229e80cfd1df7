/*
 * Simulates risk-factor paths over 10000 loops of FormRFProcess.T periods and summarises them.
 * RFSimulation prepares a single chain with three negative periods. RFSimulationAll orders all
 * given factors, building an arg for each on one shared DestinyComposer, and reads results from
 * the requested factor's arg. In both classes, Run fills one buffer per observed variable and
 * period with one value per loop. It then turns each buffer into a Result using the niveau levels
 * plus their complements.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Evdavik.DropZone;
using Evdavik.Collections;
using Evdavik.Algebra;


namespace Evdavik.TimeSeries
{
	using Sim;
	using Destiny;

	public class RFSimulation : IRFSimulation
	{
		/// <summary>
		/// Also the length of every BufVector; Run writes one entry per loop.
		/// </summary>
		public const int loops = 10000;
		readonly string[] m_observe;
		BufVector[][] m_buf;
		readonly RFProcessArg sample;
		readonly double[] m_niveau;
		RandomInitializer ini;
		readonly Evdavik.Destiny.Destiny RNP;
		internal RandomParameter periods;
		Result[] m_ergebnisse;

		public RFSimulation(string rfid, RFProcessChain chain, RFParameterSet param, double[] niveau, string[] observe)
		{
			m_observe = observe;
			// Indexed as [observed variable][period]. With 2 variables and a T of 50 this gives
			// 100 buffers of 10000 doubles.
			m_buf = new BufVector[observe.Length][];
			for (int i = 0; i < observe.Length; i++)
			{
				m_buf[i] = new BufVector[FormRFProcess.T];
				for (int j = 0; j < FormRFProcess.T; j++)
				{
					m_buf[i][j] = new BufVector(loops);
				}
			}
			periods = new RandomParameter();
			// Periods -3 to -1 give the chain a history before period 0; RFSimulationAll starts at
			// 0 instead.
			sample = new RFProcessArg(rfid, param, chain, - 3, FormRFProcess.T);
			// The same RandomParameter is passed both as the dispensation and as the buffer. The
			// Destiny and the initializer come back through out parameters.
			sample.Prepare(periods, periods, out RNP, out ini, 0);
			m_niveau = niveau;
		}

		public RandomParameter Periods => periods;

		public RFProcessArg Sample => sample;

		public void Run()
		{
			RNP.Start(loops, FormRFProcess.T);
			for (int loop = 0; loop < loops; loop++)
			{
				periods.Loop = loop;
				// Period 0 is set before StartLoop. After that, each period is set before
				// StartPeriod is called and the observed values are read.
				periods.SetPeriod(0);
				RNP.StartLoop(periods);
				for (int p = 0; p < FormRFProcess.T; p++)
				{
					periods.SetPeriod(p);
					RNP.StartPeriod(periods);
					for (int i = 0; i < m_observe.Length; i++)
					{
						m_buf[i][p].data[loop] = sample.YearAbsolute(periods, m_observe[i], p);
					}
				}
			}

			// The levels are made symmetric: niveau {0.05, 0.5} becomes {0.05, 0.5, 0.95}, because
			// Union drops the duplicate 0.5 that 1 - 0.5 produces.
			NiveauCache cache = new NiveauCache((m_niveau.Union(m_niveau.Select(x => 1.0 - x)).OrderBy(x => x).ToArray()), false);
			List<Result> list = new List<Result>();
			for (int p = 0; p < FormRFProcess.T; p++)
			{
				for (int i = 0; i < m_observe.Length; i++)
				{
					// The name is rfid_variable at period p; for example, factor A and variable X
					// give "A_X".
					Result erg = new Result(new ResultName(string.Format("{0}_{1}", sample.rfid, m_observe[i]), p, 0));
					erg.InitializeAll(m_buf[i][p], cache, false, true);
					list.Add(erg);
				}
			}
			m_ergebnisse = list.ToArray();
		}

		public Result[] ergebnisse
		{
			get
			{
				return m_ergebnisse;
			}
		}
	}

	public class RFSimulationAll : IRFSimulation
	{
		public const int loops = 10000;
		readonly string[] m_observe;
		readonly BufVector[][] m_buf;
		RFProcessArg mainsample;
		readonly double[] m_niveau;
		readonly Evdavik.Destiny.Destiny m_destiny;
		internal readonly Evdavik.Destiny.RandomParameter periods;
		Result[] m_ergebnisse;
		RFProcessArg[] m_args;
		private readonly string m_rfid;

		public RFSimulationAll(string rfid, double[] niveau, string[] observe, Risikofaktor[] rfs)
		{
			m_rfid = rfid;
			m_observe = observe;
			m_buf = new BufVector[observe.Length][];
			for (int i = 0; i < observe.Length; i++)
			{
				m_buf[i] = new BufVector[FormRFProcess.T];
				for (int j = 0; j < FormRFProcess.T; j++)
				{
					m_buf[i][j] = new BufVector(loops);
				}
			}
			periods = new Evdavik.Destiny.RandomParameter();
			List<Risikofaktor> list = new List<Risikofaktor>();
			Dictionary<string, RFFormulaRank> dep = new Dictionary<string, RFFormulaRank>();
			for (int i = 0; i < rfs .Length; i++)
            {
                Risikofaktor rf = rfs[i];
                // Only dependencies with a null Group count for ordering. A factor whose
                // dependencies all have a Group goes to the independent list.
                IEnumerable<Dependency> depend = rf.DependsFrom().Where(x=>(x.Group== null));
                if (depend.Any())
				{
					// Dictionary.Add throws if two dependent factors share an id.
					dep.Add(rf.id, new RFFormulaRank(){dep = depend.ToArray(), rf = rf});
				}
				else
				{
					list.Add(rf);
				}
			}
			// Rank relaxation: each factor's rank becomes one more than its highest-ranked dependency
			// in the dictionary. Independent factors keep rank 0 and run first.
			int cnt = 0;
			bool mod;
			do
			{
				mod = false;
				cnt++;
				foreach (KeyValuePair<string, RFFormulaRank> kv in dep)
				{
					foreach (Dependency d in kv.Value.dep)
					{
						// A factor that lists itself fails at once. Longer cycles keep raising
						// ranks on every pass until the 100-pass limit throws.
						if (d.Item == kv.Key) throw new InvalidOperationException("circular refence");
						if (dep.ContainsKey(d.Item))
						{
							// Example: A depends on B, and B depends on C, which is independent. C
							// is not in dep, so B stays at rank 0 and A becomes 1. A second pass
							// changes nothing and ends the loop.
							if (kv.Value.Rank < dep[d.Item].Rank + 1)
							{
								mod = true;
								kv.Value.Rank = dep[d.Item].Rank + 1;
							}
						}
					}
				}
				if (cnt == 100) throw new InvalidOperationException("probably circular refence");
			} while (mod);


			// Independent factors keep their input order and come first, followed by dependents in
			// ascending rank. OrderBy is stable, so equal ranks keep the dictionary's enumeration
			// order.
			Prepare(periods, periods, 0, list.Concat(dep.Values.OrderBy(x => x.Rank).Select(x=>x.rf)).ToArray (), out m_destiny);
			m_niveau = niveau;
		}

		    private class RFFormulaRank
		    {
			    public int Rank;
			    public Risikofaktor rf;
			    public IEnumerable<Dependency> dep;
		    }

		private void InitializeRandom(Risikofaktor[] rfs, out Evdavik.Destiny.Destiny destiny)
		{
			// m_args is filled in the order of rfs, and InitializeSample pairs it with rfs by the
			// same index. Both methods must therefore get the same array.
			m_args = new RFProcessArg[rfs.Length];
			int n = 0;
			DestinyComposer composer = new DestinyComposer();
			foreach (var tmprf in rfs)
            {
				RFProcessArg rfSample = new RFProcessArg(tmprf.id, tmprf.Parameter, tmprf.Chain, 0, FormRFProcess.T);
				m_args[n++] = rfSample;
				// mainsample is the arg that Run reads from. It is set only when a factor's id
				// equals m_rfid.
				if (tmprf.id == m_rfid) mainsample = rfSample;
				rfSample.InitializeRandom(new RandomInitializer(tmprf.id, composer));
			}
			// Every factor registers on the one composer before it is marked finished, so the
			// DestinyLife built from it covers all of them.
			composer.SignalFinished();
			destiny = new DestinyLife(composer);
		}

		private void InitializeSample(IDispensation steps, int years, Risikofaktor[] rfs)
		{
			((RandomParameter)steps).SetPeriod(0);
			int n = 0;
			foreach (var rf in rfs)
			{
				RFProcessArg rfSample = m_args[n++];
				foreach (RFProcess step in rf.Chain)
				{
					step.InitializeSample(rfSample, steps);
				}
			}
		}
		/// <summary>
		/// The order matters: the random slots are registered first, then the dispensation is
		/// created for T periods, and then each chain step initialises its sample.
		/// </summary>
		public void Prepare(IDispensation disp, IDispensationBuffer sample, int thread, Risikofaktor[] rfs, out Evdavik.Destiny.Destiny destiny)
	    {
		    InitializeRandom(rfs, out destiny);
			destiny.CreateDispensation(sample, new Evdavik.Destiny.Destiny.DestinyPollProvider(destiny.GetDispenser()), thread, FormRFProcess.T);
			InitializeSample(disp, FormRFProcess.T, rfs);
		}


		public RandomParameter Periods => periods;

		public void Run()
		{
			m_destiny.Start(loops, FormRFProcess.T);
			for (int loop = 0; loop < loops; loop++)
			{
				periods.Loop = loop;
				periods.SetPeriod(0);
				m_destiny.StartLoop(periods);
				for (int p = 0; p < FormRFProcess.T; p++)
				{
					periods.SetPeriod(p);
					m_destiny.StartPeriod(periods);
					for (int i = 0; i < m_observe.Length; i++)
					{
						m_buf[i][p].data[loop] = mainsample.YearAbsolute(periods, m_observe[i], p);
					}
				}
				m_destiny.EndLoop(periods);
			}

			NiveauCache cache = new NiveauCache((m_niveau.Union(m_niveau.Select(x => 1.0 - x)).OrderBy(x => x).ToArray()), false);
			List<Result> list = new List<Result>();
			for (int p = 0; p < FormRFProcess.T; p++)
			{
				for (int i = 0; i < m_observe.Length; i++)
				{
					// Same naming as RFSimulation, built from m_rfid.
					Result erg = new Result(new ResultName(m_rfid + "_" + m_observe[i], p, 0));
					erg.InitializeAll(m_buf[i][p], cache, false, true);
					list.Add(erg);
				}
			}
			m_ergebnisse = list.ToArray();
		}

		public Result[] ergebnisse
		{
			get
			{
				return m_ergebnisse;
			}
		}
	}

}
