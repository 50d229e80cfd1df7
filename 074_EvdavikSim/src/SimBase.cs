#define DEBUGOUT

using Evdavik.Algebra.Collections;
using Evdavik.DropZone;
using Evdavik.Properties;
using Evdavik.Threading;
using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.Diagnostics;
using System.Linq;

namespace Evdavik.Sim
{
	/// <summary>
	/// Basisklasse für alle Simulationen
	/// </summary>
	public abstract class SimBase
	{
		/// <summary>
		/// implementation of dispensation for each thread
		/// </summary>
		protected abstract void CreateDispensation(ActionParameter param, int thread);

		/// <summary>
		/// create parameter for a thread use of Dispense
		/// </summary>
		public abstract ActionParameter CreateSimParam(int thread, Effect.Initializer ini);

		/// <summary>
		/// Creates a series of jobs, the analysis of the results is parallelized over the threads
		/// </summary>
		protected virtual IEnumerable<JobIterator> ResultJobs()
		{
			CreateFindings();
			var analyzelist = m_dropzone.GetResultItems().Select(x => new ToAnalyze(x)).ToArray();

			#region communication buffers for the several threads

			var commData = new JobPoolThreadedData<ResultParam>(m_AnzahlThreads, bg);
			commData.AddAll(analyzelist.ToArray());

			#endregion

			yield return commData;
		}

		/// <summary>
		/// default action and episode sequence, can be overriden by Iterator
		/// </summary>
		public virtual void DefaultIterator() => Iterator = new LoopCounter(Loops, m_threadloops);

		public TerminationManager Termination { get; } = new TerminationManager(); // erfolg, varerror ...


		/// <summary>
		/// Measured times of the procedure
		/// </summary>
		private readonly EpisodeMeasurement Measurement = new EpisodeMeasurement(); // status data about the threads (and their loops)

		private bool bStarted = false;

		/// <summary>
		/// Date of the simulation
		/// </summary>
		public DateTime StartTime { get; set; }

		#region protected fields

		/// <summary>
		/// Anzahl Schleifendurchläufe der Simulation
		/// </summary>
		protected int m_loops = 0;
		/// <summary>
		/// Anzahl der Alternativen
		/// </summary>
		protected int m_AnzahlAlternativen = 1;

		/// <summary>
		/// Anzahl der Perioden
		/// </summary>
		protected int m_MaxPeriods = 1;

		protected int m_AnzahlThreads = 0;

		/// <summary>
		/// Options passed adto the dropzone
		/// </summary>
		protected SimOptions m_options;

		/// <summary>
		/// The outside visible dropzone collecting the results
		/// </summary>
		protected DropZone.DropZone m_dropzone;

		/// <summary>
		/// initial property provider for each alternative
		/// </summary>
		protected ProviderTemplate m_SimTemplate;

		/// <summary>
		/// simulation context children for all alternatives and threads
		/// </summary>
		protected SimulationContext m_context;

		/// <summary>
		/// one threadloop for each thread
		/// </summary>
		protected internal ThreadLoop[] m_threadloops;

		/// <summary>
		/// only one logfile
		/// </summary>
		protected bool m_debugopened;

		#endregion
		#region public settable
		public Problems Problems { get; set; }

		/// <summary>
		/// nur DropZone, kein echte Simulation
		/// </summary>
		public bool CreateDropzoneOnly { get; set; } = false;

		/// <summary>
		/// switches the optimization off
		/// </summary>
		public bool NoOptimization { get; set; } = false;

		/// <summary>
		/// Debugger, that can be set ... Typ installed by the compiling procedure
		/// </summary>
		public IDebugger debugger { get; set; }

		private IFinalRequestedNiveaus m_Niveaus = new RequestedNiveaus(new double[] { .99, .95 }).CreateFinal();
		/// <summary>
		/// Requested VaR niveaus
		/// </summary>
		public IFinalRequestedNiveaus Niveaus
		{
			get => m_Niveaus;
			// Null is rejected so the getter always returns usable levels; the default is 0.99 and
			// 0.95.
			set => m_Niveaus = value ?? throw new ArgumentNullException(nameof(Niveaus));
		} // levels to analyze

		private JobIterator m_proceeder = null;

		/// <summary>
		/// Iterator as proceeder, if none assigned the LoopCounter ist used by default
		/// </summary>
		public JobIterator Iterator
		{
			get => m_proceeder;
			set => m_proceeder = value;
		}

		#endregion

		public delegate void InitDelegate(SimBase sender, Effect.Initializer ini);

		public event InitDelegate BeforeInit;

		public event InitDelegate AfterInit;

        public event InitDelegate BeforeCompile;

        public event InitDelegate AfterCompile;

        protected SimBase()
		{
			m_context = new SimulationContext();
			Problems = new Problems();
		}

		public virtual void Destroy()
		{
			((BunchOfThingsAuto<SID, object>)m_context).Dispose();
			m_context = null;
			DebugThreadLoop.ClearDebugParam();
		}

		protected virtual void OnBeforeInit(Effect.Initializer ini)
		{
			BeforeInit?.Invoke(this, ini);
		}

		protected virtual void OnAfterInit(Effect.Initializer ini)
		{
			AfterInit?.Invoke(this, ini);
		}

		protected virtual void OnBeforeCompile(Effect.Initializer ini)
		{
            BeforeCompile?.Invoke(this, ini);
		}

		protected virtual void OnAfterCompile(Effect.Initializer ini)
		{
            AfterCompile?.Invoke(this, ini);
		}

		/// <exception cref="SimulationException"></exception>
		public void Start()
		{
			// Zero loops is rejected before any timing or debug session starts. The progress and
			// per-loop figures also divide by the loop count.
			if (Loops == 0)
			{
				throw new SimulationException(SimulationException.errorcodes.invalidparam);
			}
			Measurement.Clear();
			// A preset StartTime back-dates the first time mark; otherwise timing starts now.
			if (StartTime.Ticks > 0)
			{
				Measurement.TriggerTo(StartTime.Ticks);
			}
			else
			{
				Measurement.TriggerNow();
			}
			// A debug session opens only for a single thread (or none), since one session cannot
			// follow parallel threads.
			if (m_AnzahlThreads <= 1)
			{
				debugger?.OpenSession("doc");
			}
			try
			{
				SimInit();
				bStarted = true;
			}
			catch (Exception ex)
			{
				// The session opened above is closed on a failed init. bStarted stays false, so
				// run refuses to go on.
				debugger?.CloseSession();
				throw new InvalidOperationException("Simulation Initializer", ex);
			}
		}

		public void run()
		{
			if (!bStarted)
			{
				throw new InvalidOperationException("call start before calling run");
			}
			try
			{
                Measurement.TriggerNow();
				if (Iterator == null)
					DefaultIterator();

				int AnzahlLoops = Loops;
				int AnzahlThreads = m_threadloops.Length;

				// The loop iterator runs as the first job, before the result analysis jobs, so
				// analysis works on completed loops.
				var master = new MasterThread(AnzahlThreads, Termination, ResultJobs().Prepend(Iterator).ToArray())
				{
					Measurement = Measurement // measurement is reported to the job report
				};
				JobReport = new MasterReport { Master = master };
				master.Run();

				// Writing to the dropzone is closed before cancellation or thread errors are
				// checked, so it is closed on every path.
				m_dropzone.CloseWriting();

				if (Termination.Termination == TerminationFlag.CanceledByQuestion)
				{
					m_dropzone.Dispose();
					throw new UserCancelException();
				}
				if (Termination.Termination == TerminationFlag.ThreadException)
				{
					m_dropzone.Dispose();
					throw new InvalidOperationException("Thread Exception", Termination.Exception);
				}

				SimFinish();             // auswerten

				m_dropzone.Dispose();
				Measurement.TriggerNow();

				float total = (float)Measurement.SpanTotalInMicroseconds;
				// The measured section shares replace the default weights that ProgressPercent
				// uses in later runs. Because the array is static, every instance sees them.
				for (int i = 0; i < 3; ++i)
				{
					sectionrel[i] = (float)(Measurement.SpanInMicroseconds(i, i + 1) / total);
				}

                Ergebnisse.performance = new Performance
                {
                    Initial = Measurement.SpanInMicroseconds(0, 1),
                    Simulation = Measurement.SpanInMicroseconds(1, 2),
                    Analyse = Measurement.SpanInMicroseconds(2, 4),
                    Total = Measurement.SpanTotalInMicroseconds,
                    Loops = AnzahlLoops,
                    Quantile = NumQuantile,
                    Periods = m_MaxPeriods,
                    Alternativen = m_AnzahlAlternativen,
                    Threads = AnzahlThreads,
                    PerLoop = Measurement.SpanInMicroseconds(1, 2) / AnzahlLoops,
                    PerQuantil = Measurement.SpanInMicroseconds(2, 4) / NumQuantile
                };
            } finally
			{
				// The finally block always runs, so the session closes and the master reference is
				// released even when the run fails or is canceled.
				debugger?.CloseSession();
				if (JobReport != null)
					((MasterReport)JobReport).Master = null; // delete reference, would block garbage-colletor
			}
		}

		protected static readonly float[] sectionrel = { .05f, .9f, .05f };

		/// <summary>
		/// progress in percent
		/// </summary>
		public virtual float ProgressPercent
		{
			get
			{
				if (JobReport == null)
				{
					return 0;
				}
				var p = JobReport.GetEpisodeStatus();
				// Episode -1 means not started. In episode 0 progress counts loops; in episode 1
				// it counts quantile rows. int.MaxValue means done. With the default shares, loop
				// 500 of 1000 gives 0.05 + 0.9 × 0.5 = 0.5.
				float done =
					p.Episode == -1 ? 0
					: p.Episode == 0 ? sectionrel[0] + sectionrel[1] * p.CurrentLoopInEpisode / m_loops
					: p.Episode == 1 ? sectionrel[0] + sectionrel[1] + sectionrel[2] * ((float)p.CurrentLoopInEpisode / DropZone.RowLength)
					: p.Episode == int.MaxValue ? 1
					: throw new InvalidProgramException("undefined progress phase");
				return done;
			}
		}

		/// <summary>
		/// overall timing status of the simulation, which also serves for a job status report
		/// </summary>
		public IEpisodeStatus JobReport { get; private set; }

		/// <summary>
		/// Progress internal status
		/// </summary>
		public enum ProgressPhase
		{
			/// <summary>
			/// intitialize of the simulation state
			/// </summary>
			start,
			/// <summary>
			/// loop with macroeconomic scenario generation
			/// </summary>
			loop,
			/// <summary>
			/// analyze of the results at the end of the simulation
			/// </summary>
			analyze,
			/// <summary>
			/// finished
			/// </summary>
			finished
		};

		private readonly SimDecorationData m_decoration = new SimDecorationData();

		private BufVector m_decobuf;

		/// <summary>
		/// real simulation data
		/// </summary>
		public SimDecorationData DecorationData
		{
			get
			{
				if (m_decoration.bEnabled)
				{
					if (JobReport != null)
					{
						var stat = JobReport.GetEpisodeStatus();
						m_decoration.loops = JobReport.GetEpisodeStatus().CurrentLoopInEpisode;
						// Episode -1 to 1 maps to start, loop and analyze by adding 1, and
						// int.MaxValue maps to finished.
						m_decoration.Phase = stat.Episode == int.MaxValue ? ProgressPhase.finished : (ProgressPhase)(stat.Episode + 1);
					}
					if (m_decoration.SampleData == null)
					{
						// The sample buffer is sized by Loops when first used and is not resized
						// if Loops changes later.
						m_decobuf = new BufVector(Loops);
						m_decoration.SampleData = m_decobuf.data;
					}
					if (m_dropzone?.Initialized == true)
					{
						// periods still holds the value from the previous call here, because it is
						// recalculated further down.
						m_decoration.datacollected = m_decoration.periods * NumQuantile;
						var quantiltarget = m_dropzone.GetResultItems().OfType<IValueTarget<double>>()
								.FirstOrDefault(x => new ResultName("Jahresueberschuss", 0, 0).Equals(x.ResultName))?.Elements
								.OfType<FullItem>().FirstOrDefault();
						if (quantiltarget != null)
						{
							quantiltarget.GetVector(m_decobuf);
							// When the named target is found, its fill count replaces the loop
							// count taken from the job status.
							m_decoration.loops = quantiltarget.FilledWith;
						}
					}
					m_decoration.periods = m_decoration.loops * m_AnzahlAlternativen * MaxPeriods;
					if (debugger?.IsDebugging == true)
					{
						m_decoration.ProtocolMessage = debugger.ProtocolMessage;
					}
					else
					{
						m_decoration.ProtocolMessage = string.Empty;
					}
				}
				return m_decoration;
			}
		}

		/// <summary>
		/// simulation success, loop counter is undefined if false
		/// </summary>
		public bool Successfull => Termination.Termination == TerminationFlag.Successfull;

		/// <summary>
		/// Access to the wrapping context
		/// </summary>
		public SimulationContext Context { get => m_context; }

		/// <summary>
		/// Anzahl Quantile(PI.zew) = DropZone.RowLength
		/// </summary>
		public int NumQuantile => DropZone.RowLength;

		/// <summary>
		/// Anzahl Schleifendurchläufe der Simulation
		/// </summary>
		public int Loops => m_loops;

		/// <summary>
		/// the simulation period range
		/// </summary>
		public int MaxPeriods => m_MaxPeriods;

		/// <summary>
		/// Result vectors ready for analysis
		/// </summary>
		public DropZone.DropZone DropZone => m_dropzone;

		public virtual Effect.Initializer SimInit()
		{
			DebugThreadLoop.ClearDebugParam();
			if (!CreateDropzoneOnly)
			{
				DoOpenDebug();
			}
			return null;
		}

		public virtual void LoopInit(int loop)
		{
		}

		public virtual void LoopFinish()
		{
			DoEndDebugLoop();
		}

		public virtual Findings CreateFindings()
		{
			m_ergebnisse = new Findings
			{
				loops = m_loops,
				MaxPeriods = m_MaxPeriods,
				MaxAlternatives = m_AnzahlAlternativen,
			};
			Context.Set<Findings>("Findings", m_ergebnisse);
			return m_ergebnisse;
		}

		/// <summary>
		/// possibility not to modify the descendents
		/// </summary>
		public virtual void AdditionalFindings(Findings Ergebnisse)
		{
		}

		public virtual void SimFinish()
		{
			AdditionalFindings(m_ergebnisse);
			DoCloseDebug();
		}

		/// <summary>
		/// Simulation results
		/// </summary>
		public Findings Ergebnisse => m_ergebnisse;

		protected Findings m_ergebnisse;

		/// <summary>
		/// This factory builds the parameter for each result-analysis thread slot, sharing the
		/// findings and the problem list.
		/// </summary>
		private ResultParam bg(int nr) => new ResultParam(nr, Ergebnisse, m_loops, Problems);

		public virtual IEnumerable<ThreadLoop> ThreadLoops
		{
			get
			{
				return m_threadloops;
			}
		}

		/// <summary>
		/// contemporary debugging of the output
		/// </summary>
		public virtual void EndDebugLoop()
		{
		}

		protected virtual void OpenDebug()
		{
		}

		protected virtual void CloseDebug()
		{
		}

		[Conditional("DEBUGOUT")]
		public void DoCloseDebug()
		{
			// The flag makes closing happen only once and only after an open. The calls vanish if
			// DEBUGOUT is undefined.
			if (m_debugopened)
			{
				CloseDebug();
				m_debugopened = false;
			}
		}

		[Conditional("DEBUGOUT")]
		public void DoOpenDebug()
		{
			OpenDebug();
			m_debugopened = true;
		}

		[Conditional("DEBUGOUT")]
		public void DoEndDebugLoop()
		{
			if (m_debugopened)
			{
				EndDebugLoop();
			}
		}

		public PropertyProvider[] LastSimulationBuffer
		{
			get
			{
				var l = new List<PropertyProvider>();
				for (int i = 0; i < m_AnzahlAlternativen; ++i)
				{
					// Only thread 0's buffers are read, in alternative order, giving the last
					// periods simulated by that thread.
					l.AddRange(m_threadloops[0][i].simperiods);
				}
				return l.ToArray();
			}
		}

		public bool[] Abortions
		{
			get // ja Kalkuls kennen Aborts nicht!, also hier
			{
				// Without an "aborted" stage the result is all false, one entry per alternative
				// and period in the same order as the loop below.
				if (!m_threadloops[0][0].Abort.Manager.HasStage("aborted"))
				{
					return Enumerable.Range(0, m_AnzahlAlternativen * MaxPeriods).Select(x => false).ToArray();
				}
				var l = new List<bool>();
				for (int i = 0; i < m_AnzahlAlternativen; ++i)
				{
					for (int j = 0; j < MaxPeriods; ++j)
					{
						l.Add(m_threadloops[0][i].Abort.StageOfPeriod(j) == StageID.aborted);
					}
				}
				return l.ToArray();
			}
		}
		public delegate void SimInitDumpDelegate(IndentedTextWriter writer, Effect.Initializer ini);
		public static SimInitDumpDelegate SimInitDump;
	}
}
