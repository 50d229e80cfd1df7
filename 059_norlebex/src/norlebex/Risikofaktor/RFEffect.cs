/*
 * Builds the simulation pieces that drive risk factors. For each thread, RFEffect makes copies of
 * every RFProcessArg and hands them to an RFAction. Through a SimFaktorenInventar, that action
 * looks up factors by name without regard to case. At period 0, the RFAction links each factor to
 * the current sample. DestinyEffect looks up a compiled "Action" method on the "DestinyYearly"
 * type, and DestinyCompiledAction binds that method to the poll-set entry of each period. Before
 * creating actions, RFEffect registers correlation and random initializers with the destiny
 * composer.
 */
using norlebex.Risikofaktor.forms;
using norlebex.uprofil;
using norlebex.uprofil.Forms;
using Evdavik;
using Evdavik.Aggr;
// using Evdavik.CommandControl;
using Evdavik.Destiny;
// using Evdavik.Formula;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Documents;
using Evdavik.Matrix;
// using Evdavik.Runtime;
using Evdavik.Sim;
using Evdavik.TimeSeries;
// using Evdavik.Compiler.Syntactical;
using System;
using System.Reflection;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using System.Linq;
using DVGrid = System.Windows.Forms.DataVisualization.Charting;

namespace norlebex.Risikofaktor
{
	/// <summary>
	/// Holds only a factor and a year. value and GrowthRate read the factor at the moment they are
	/// called, so they show its current sample.
	/// </summary>
	public class SimFaktorYear : IRisikofaktorYear
	{
		public IRisikofaktor faktor;
		public int year;

		public double value()
		{
			return faktor[year];
		}

		public double GrowthRate()
		{
			return faktor.GrowthRate(year);
		}
	}

	public class SimFaktorenInventar : IFaktoreninventar
	{
		readonly Dictionary<string, RFThreadedFaktor> m_faktoren;

		public SimFaktorenInventar(int thread, RFProcessArg[] faktoren)
		{
			// A duplicate rfid, including one that differs only in case, makes ToDictionary throw
			// an ArgumentException.
			m_faktoren = faktoren.ToDictionary(x => x.rfid, x => new RFThreadedFaktor(x), StringComparer.OrdinalIgnoreCase);
		}

		public void SetSample(IDispensation sample)
		{
			// Every factor gets the same dispensation object.
			foreach (var book in m_faktoren)
			{
				book.Value.Dispensation = sample;
			}
		}

		public IRisikofaktor this[string key]
		{
			get 
			{ 
				// When a key is missing, the exception is rethrown as an InvalidOperationException
				// with the key added to the message.
				try
				{
					return m_faktoren[key];
				}
				catch (Exception e)
				{
					throw new InvalidOperationException(e.Message + " " + key, e);
				}
			}
		}

		public bool ContainsKey(string key)
		{
			return m_faktoren.ContainsKey(key);
		}

		public IRisikofaktorYear this[string key, int year]
		{
			get 
			{
				// The factor is looked up immediately, so an unknown key throws here and not when
				// the value is read.
				return new SimFaktorYear() { faktor = this[key], year = year };
			}
		}
	}

	public class RFAction : Evdavik.Sim.IAction
	{
		protected RFProcessArg[] m_faktoren;
		protected SimFaktorenInventar m_inv;
		protected Competence m_competence;

		public RFAction(RFProcessArg[] faktoren, SimFaktorenInventar inv, int thread)
		{
			m_faktoren = faktoren;
			m_inv = inv;
			m_competence = new Competence() { Thread = thread };
		}

		ICompetence Evdavik.Sim.IAction.Competence
		{
			get { return m_competence; }
		}

		void Evdavik.Sim.IAction.Action(ActionParameter param)
		{	
		}

		void Evdavik.Sim.IAction.Initialize(ActionParameter param)
		{
			// The sample is set up only once, at period 0. The inventory is linked to the sample
			// first, then each process arg is initialized with FormRFProcess.T, and then the
			// period is set to 0.
			if (param.Period == 0)
			{
				m_inv.SetSample(param);
				foreach (RFProcessArg prc in m_faktoren) { prc.InitializeSample(param, FormRFProcess.T); }
				param.SetPeriod(0);
			}
		}
		
		public IFaktoreninventar Inventar
		{
			get { return m_inv; }
		}
	}

	public class DestinyCompiledAction : Evdavik.Sim.IAction
	{
		public delegate void SimpleAction();
		private readonly MethodInfo m_actioninfo;
		private SimpleAction m_action;

		public DestinyCompiledAction(ICompetence competence, MethodInfo actioninfo)
		{
			// Accepts only a competence whose thread and period are not negative and whose
			// alternative is 0.
			if (competence.Thread < 0 || competence.Period < 0 || competence.Alternative != 0) throw new InvalidOperationException("Competence of Compiled Action invalid");
			m_actioninfo = actioninfo ?? throw new ArgumentNullException(nameof(actioninfo));
			Competence = competence;
		}

		public void Action(ActionParameter param)
		{
			// Requires Initialize to have run; otherwise m_action is null.
			m_action();
		}

		public ICompetence Competence { get; }

		public void Initialize(ActionParameter param)
		{
			var pollset = param.ThreadContext.Get<IPollSet>(Ctx.BufferContainer);
			if (pollset == null) throw new InvalidOperationException();
			// Binds the compiled method to the poll-set object for the current period. With
			// throwOnBindFailure set to true, a signature that doesn't fit throws here rather than
			// returning null.
			m_action = (SimpleAction)Delegate.CreateDelegate(typeof(SimpleAction), pollset[param.Period], m_actioninfo, true);
		}
	}

	public class DestinyEffect : Evdavik.Sim.Effect
	{
		private MethodInfo m_actioninfo;

		public override void Initialize(Initializer ini)
		{
			base.Initialize(ini);

			// Looks up the method only on the output pass and only once. If the template is not a
			// CompiledTemplate or has no DestinyYearly type, m_actioninfo stays null and
			// CreateStagedAction returns null.
			if (ini.action == IniAction.output && m_actioninfo == null)
			{
                if (ini.SimTemplate == null) throw new InvalidOperationException();
                var destinyType = (ini.SimTemplate as Evdavik.Compiler.CompiledTemplate)?.FindRest("DestinyYearly");

				if (destinyType == null) return;

                m_actioninfo = destinyType.GetMethod("Action");
                if (m_actioninfo == null) throw new InvalidOperationException();
			}		
		}

		public override IAction CreateStagedAction(ActionCreateParam param)
		{
			// A nonzero alternative throws; an aborted stage returns null.
			if (param.alternative != 0) throw new InvalidOperationException();
			if (param.stage != StageID.aborted)
			{
				if (m_actioninfo != null)
				{
					return new DestinyCompiledAction(param.CreateCompetence(), m_actioninfo);
				}
			}

			return null;
		}
	}

	public class RFEffect : Evdavik.Sim.Effect, IThreadedFaktoreninventar
	{
		protected readonly KorrelationInitializer2 m_ki;

		private readonly RFProcessArg[] m_faktoren;
		private readonly int m_MaxYears;

		protected Dictionary<int, RFAction> m_clones;

		public RFEffect(RFProcessArg[] faktoren, SparseMatrix korrelationen, int MaxYears)
		{
			if (korrelationen != null)
			{
				// A correlation initializer is built only when a matrix is given; it is keyed by
				// the factor ids in the order of faktoren.
				m_ki = new KorrelationInitializer2("RF", korrelationen, faktoren.Select(r => r.rfid).ToArray());
			}

			m_faktoren = faktoren;
			m_MaxYears = MaxYears;
		}

		public virtual IRandomInitializer CreateRI(string rfid, DestinyComposer composer)
		{
			return new RandomInitializer(rfid, composer);
		}

		public override void Initialize(Initializer ini)
		{
			if (ini.action == IniAction.random)
			{
				if (m_ki?.Correlation != null)
				{
					// Registers the correlation so it is drawn again in each period.
					ini.destiny.RegisterA(m_ki.Correlation, Destiny.Drawing.PerPeriod, "RF_Korrelation");
				}

				for (int k = 0; k < m_faktoren.Length; k++)
				{
					RFProcessArg prc = m_faktoren[k];
					// InitializeRandom has to fill RandomIndex before the epsilon lookup below can
					// find a dispenser.
					prc.InitializeRandom(CreateRI(prc.rfid, ini.destiny));
				}

				if (m_ki != null && !m_ki.IsEmpty)
				{
					foreach (RFProcessArg prc in m_faktoren)
					{
						// Only factors that have an "epsilon" dispenser are correlated; any others
						// are left out.
						if (prc.RandomIndex.Keys.Contains("epsilon"))
						{
							var dispenser = prc.RandomIndex["epsilon"];
							m_ki.CreateKorrelation(prc.rfid, ini.destiny, dispenser);
						}
					}
				}
			}
		}

		public override IAction CreateStagedAction(ActionCreateParam param)
		{
			if (param.stage == StageID.aborted) return null;

			// Copies are cached per thread. For example, a second request for thread 2 returns the
			// same RFAction, and so the same per-thread copies, as the first.
			if (m_clones == null) m_clones = new Dictionary<int,RFAction>();
			if (!m_clones.ContainsKey(param.thread))
			{
				RFProcessArg[] kopien = new RFProcessArg[m_faktoren.Length];

				// Each copy gets the thread number and m_MaxYears.
				for (int k = 0; k < m_faktoren.Length; k++) kopien[k] = new RFProcessArg(m_faktoren[k], param.thread, m_MaxYears);
				m_clones[param.thread] = new RFAction(kopien, new SimFaktorenInventar(param.thread, kopien), param.thread);
			}

			return m_clones[param.thread];
		}

		public override void Dump(IndentedTextWriter writer)
		{
			// Writes one line per factor, listing the labels of its processes.
			foreach (RFProcessArg lProzessArg in m_faktoren)
			{
				writer.Write("{0}: ", lProzessArg.rfid);
				foreach (RFProcess lProzess in lProzessArg.processes)
				{
					writer.Write("Process={0};", lProzess.label);
				}
				writer.WriteLine();
			}
		}

		#region IThreadedFaktoreninventar

		IFaktoreninventar IThreadedFaktoreninventar.this[int thread]
		{
			// Works only for threads that CreateStagedAction has already served. Before the first
			// call m_clones is null, and an unknown thread throws KeyNotFoundException.
			get { return m_clones[thread].Inventar; }
		}

		int IThreadedFaktoreninventar.Threads
		{
			// Counts only the threads whose clones have been created so far.
			get { return m_clones.Count; }
		}

		#endregion
	}
}
