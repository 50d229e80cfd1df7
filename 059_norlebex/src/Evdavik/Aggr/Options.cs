using System;
using System.ComponentModel;
using System.Threading;
using Evdavik.Algebra.Attributes;
using Evdavik.Documents;
using Evdavik.DropZone;
using Evdavik.Framework.Simulation;
using Evdavik.Properties;
using Evdavik.Services;
using Evdavik.Sim;

namespace Evdavik.Aggr
{
	/// <summary>User settings of the program (user scope, stored under DefaultSettingsName).</summary>
	[Serializable]
	public class GeneralOptions : INotifyPropertyChanged
	{
		public static readonly SettingsKey<GeneralOptions> DefaultSettingsName = "GeneralOptions";

		/// <summary>The settings in use; the defaults when none are registered.</summary>
		public static GeneralOptions CurrentInstance => Current(DefaultSettingsName, ref s_default);
		private static GeneralOptions s_default;

		[field: NonSerialized]
		public event PropertyChangedEventHandler PropertyChanged;

		public bool confirmdelete { get; set; } = true;
		public bool noemptylines { get; set; }
		public bool navigationright { get; set; }
		public bool relevanzeditable { get; set; }
		public bool ComputeRelevanz { get; set; }
		public string lang { get; set; } = "de";

		/// <summary>attribute of the templates that holds the label in the language of the user</summary>
		public AttrID<Prop> defaultLangAttribute => AttributeRegister<Prop>.IDOf<string>("label" + (string.IsNullOrEmpty(lang) || lang == "de" ? string.Empty : "." + lang));

		private bool m_advanced;
		public bool Advanced
		{
			get { return m_advanced; }
			set { if (m_advanced != value) { m_advanced = value; PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Advanced))); } }
		}

		internal static T Current<T>(SettingsKey<T> key, ref T fallback) where T : class, new()
		{
			var settings = Central.Instance.Settings();
			if (settings != null && settings.HasValue(key.Name))
				return settings.Get(key);
			return fallback ?? (fallback = new T());
		}
	}

	/// <summary>Print settings: collate risks (each on its own page) and the three header and footer texts, which the print reads as "Printing".</summary>
	[Serializable]
	public class PrintOptions : Evdavik.Render.HeaderFooter
	{
		public static readonly SettingsKey<PrintOptions> DefaultSettingsName = "Printing";
		public static PrintOptions CurrentInstance => GeneralOptions.Current(DefaultSettingsName, ref s_default);
		private static PrintOptions s_default;

		public bool collaterisk { get; set; }
	}

	/// <summary>Run settings of the simulations (loops, threads, memory options, quantile levels).</summary>
	[Serializable]
	public class SimOptions : ISimOptions
	{
		public static readonly SettingsKey<SimOptions> DefaultSettingsName = "SimOptions";
		public static SimOptions CurrentInstance => GeneralOptions.Current(DefaultSettingsName, ref s_default);
		private static SimOptions s_default;

		/// <summary>The parameters of the risk part of the rating.</summary>
		public static teldarel.data.IRisikoOptions RisikoOptions() => teldarel.data.RisikoOptions.Current;
		/// <summary>The options the user interface shows (PoD and so on).</summary>
		public static teldarel.data.RisikoOptions UIOptions => teldarel.data.RisikoOptions.Current;

		public int loops { get; set; } = 10000;
		public int NumThreads { get; set; } = Environment.ProcessorCount;
		public bool MemOptQuantil { get; set; }
		public bool HardDisk { get; set; }
		public bool HalfPrec { get; set; }
		public double[] Niveaus { get; set; } = { 0.95, 0.99 };

		public SimSettings CreateSimSettings()
		{
			var o = Evdavik.DropZone.SimOptions.none;
			if (MemOptQuantil) o |= Evdavik.DropZone.SimOptions.MemOptQuantil;
			if (HardDisk) o |= Evdavik.DropZone.SimOptions.HardDisk;
			if (HalfPrec) o |= Evdavik.DropZone.SimOptions.HalfPrec;
			// 0 threads (forced by 055 DravonixFrame) stands for the default: one thread per processor
			return new SimSettings(loops, NumThreads > 0 ? NumThreads : Environment.ProcessorCount, o, new RequestedNiveaus(Niveaus));
		}
	}

	/// <summary>
	/// Runs the simulation of a frame for a document in the background: Start returns at once,
	/// Finished is set when the run has ended (also after an error, see Error).
	/// </summary>
	public class RunSimulation
	{
		private readonly SimulationFrame m_frame;
		private readonly IDocument m_doc;
		private readonly SimSettings m_settings;
		private SimBase2 m_sim;

		public RunSimulation(SimulationFrame frame, IDocument doc, DefaultObserver observer = null)
			: this(frame, doc, SimOptions.CurrentInstance.CreateSimSettings(), observer) { }

		public RunSimulation(SimulationFrame frame, IDocument doc, SimSettings settings, DefaultObserver observer = null)
		{
			m_frame = frame ?? throw new ArgumentNullException(nameof(frame));
			m_doc = doc ?? throw new ArgumentNullException(nameof(doc));
			m_settings = settings ?? SimOptions.CurrentInstance.CreateSimSettings();
			Observer = observer;
		}

		public DefaultObserver Observer { get; }
		public ManualResetEvent Finished { get; } = new ManualResetEvent(false);
		public Exception Error { get; private set; }
		public Findings Ergebnisse => m_sim?.Ergebnisse;
		public float ProgressPercent => m_sim?.ProgressPercent ?? 0f;

		public void Start()
		{
			Finished.Reset();
			new Thread(Run) { IsBackground = true, Name = "RunSimulation" }.Start();
		}

		/// <summary>Runs the simulation in the calling thread.</summary>
		public void Run()
		{
			try
			{
				m_sim = m_frame.CreateSimulator(m_doc, m_settings);
				m_sim.debugger = Debugger.MyDebugger;
				m_sim.Start();
				m_sim.run();
				// the findings go into the document when it keeps simulation results
				if (m_doc.Member.ContainsKey(SimResult.Findings.ID))
					m_doc[SimResult.Findings] = m_sim.Ergebnisse;
			}
			catch (Exception ex)
			{
				Error = ex;
			}
			finally
			{
				Finished.Set();
			}
		}
	}

	/// <summary>Observer of the template analysis of a simulation run: reports nothing.</summary>
	public class DefaultObserver : Evdavik.Algebra.Optimization.IObserver
	{
		public Evdavik.Algebra.Optimization.TemplateAnalysis2 Analysis { get; set; }
		public bool Notify => false;
		public EffectedPositions CreateEffectedPositions() => new EffectedPositions();
	}

	/// <summary>
	/// Progress window of a simulation run of the current document; FinishedEvent is set when the
	/// run has ended, the findings are then in the document.
	/// </summary>
	public class SimulationForm : System.Windows.Forms.Form
	{
		/// <summary>the frame the program simulates with</summary>
		public static SimulationFrame sim => SimulationFrame.DefaultFrame;

		private readonly System.Windows.Forms.ProgressBar m_progress = new System.Windows.Forms.ProgressBar { Dock = System.Windows.Forms.DockStyle.Fill, Maximum = 100 };
		private readonly System.Windows.Forms.Timer m_timer = new System.Windows.Forms.Timer { Interval = 250 };
		private readonly SimSettings m_settings;
		private readonly DefaultObserver m_observer;
		private RunSimulation m_run;

		public SimulationForm(System.Windows.Forms.IWin32Window owner, SimSettings settings, SimulationFrame frame, DefaultObserver observer)
		{
			Owner = owner as System.Windows.Forms.Form;
			m_settings = settings;
			m_observer = observer;
			Frame = frame;
			Text = "Simulation";
			ClientSize = new System.Drawing.Size(300, 30);
			StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			Controls.Add(m_progress);
			m_timer.Tick += (s, e) => OnTick();
		}

		public SimulationFrame Frame { get; private set; }
		public RunSimulation Run => m_run;
		public WaitHandle FinishedEvent => m_run?.Finished;

		/// <summary>Starts the simulation of the document in the background and shows the progress.</summary>
		public void StartIt(SimulationFrame frame, IDocument doc)
		{
			Frame = frame ?? Frame ?? sim;
			m_run = new RunSimulation(Frame, doc, m_settings, m_observer);
			m_run.Start();
			m_timer.Start();
			if (!Visible && Owner != null) Show(Owner);
		}

		private void OnTick()
		{
			if (m_run == null) return;
			m_progress.Value = Math.Max(0, Math.Min(100, (int)m_run.ProgressPercent));
			if (m_run.Finished.WaitOne(0))
			{
				m_timer.Stop();
				if (m_run.Error != null) Central.Instance.Console().Prompt(m_run.Error.GetBaseException().Message, ConsoleCategory.Error);
				var program = Central.Instance.Get(NavBase.Program.ProgramKey);
				if (program.CurrentNode is Evdavik.Render.IRendering) program.CmdRefresh(); // the report shown shows this run's findings
				Close();
			}
		}
	}
}
