using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Evdavik;
using Evdavik.AppComposition.Markup;
using Evdavik.BasicApp;
using Evdavik.Destiny;
using Evdavik.Diagnostic;
using Evdavik.GlobalRes;
using Evdavik.Intern;
using Evdavik.Sim;
using HistNav;
using StratNav.Frame.Config;
using Xunit;

namespace StratNav.Tests
{
	[CollectionDefinition("Program")]
	public class ProgramCollection : ICollectionFixture<ProgramFixture> { }

	/// <summary>Entry point of this test assembly: it only becomes the entry assembly of the program's domain.</summary>
	static class Launcher { static void Main() { } }

	/// <summary>
	/// The program runs in an application domain of its own whose entry assembly is this test assembly
	/// (product "Risikokompass", version 1.0.0.0 as the program's): the program reads its name and version
	/// from the entry assembly (window caption, document info and its version check), which in the test
	/// process would be the test host. Test bodies are static methods run there by name.
	/// </summary>
	public class ProgramFixture : IDisposable
	{
		readonly ProgramHost m_host;
		public ProgramFixture() : this("StratNav.dat") { }
		protected ProgramFixture(string dat)
		{
			var asm = typeof(ProgramFixture).Assembly;
			var dir = Path.GetDirectoryName(asm.Location);
			var domain = AppDomain.CreateDomain("StratNav", null, new AppDomainSetup { ApplicationBase = dir, ConfigurationFile = Path.Combine(dir, "StratNav.exe.config") }); // the program's configuration
			// Mono shares an assembly file's resolved references between the domains of a process: a domain that loaded this test assembly
			// would hold every module that an earlier configuration's tests used through it, and the program registers what is loaded
			// (the restructuring's credits beside the financial navigator stop its start). Each configuration runs a copy of its own.
			var own = Path.Combine(dir, Path.GetFileNameWithoutExtension(dat), Path.GetFileName(asm.Location));
			Directory.CreateDirectory(Path.GetDirectoryName(own));
			File.Copy(asm.Location, own, true);
			domain.ExecuteAssembly(own);
			domain.SetData("dat", dat); // the shipped configuration the program starts with
			m_host = (ProgramHost)domain.CreateInstanceAndUnwrap(asm.FullName, typeof(ProgramHost).FullName);
			m_host.Start();
		}

		/// <summary>Runs the static test body <paramref name="method"/> of <paramref name="type"/> in the program's domain.</summary>
		public void Run(Type type, string method)
		{
			var failure = m_host.Run(type.FullName, method);
			if (failure != null) throw new Xunit.Sdk.XunitException(failure);
		}

		public void Dispose() => m_host.Stop();
	}

	/// <summary>
	/// What Main does after the licence check, with the shipped configuration (StratNav.dat, packed from
	/// 079_StratNav/config), on a UI thread of its own that runs the main window's message loop. Tests run
	/// commands there (<see cref="Command"/>) and answer the program's modal forms (<see cref="Answer"/>).
	/// </summary>
	public class ProgramHost : MarshalByRefObject
	{
		public static ProgramHost Current;
		public override object InitializeLifetimeService() => null;

		public string Run(string type, string method)
		{
			try { typeof(ProgramHost).Assembly.GetType(type).GetMethod(method, System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public).Invoke(null, null); return null; }
			catch (System.Reflection.TargetInvocationException ex) { return ex.InnerException.ToString(); }
			catch (Exception ex) { return ex.ToString(); }
		}

		public class Recorder : IConsole, IErrorHandler
		{
			public readonly List<string> Lines = new List<string>();
			public readonly List<Exception> Errors = new List<Exception>();
			public ConsoleResult Reply = ConsoleResult.Cancel;
			public void Log(string message, ConsoleCategory category) => Lines.Add(message);
			public void Prompt(string message, ConsoleCategory category) => Lines.Add(message);
			public ConsoleResult Question(string message, ConsoleResult possibleResults, ConsoleCategory category) { Lines.Add(message); return Reply; }
			public void Status(StatusMessage message) { }
			public void ReportError(Exception ex) => Errors.Add(ex);
		}

		public readonly Recorder Rec = new Recorder();
		public List<Exception> StartErrors;
		public RIKOProgram Program;
		public MainWindow Window;
		public string Dir, Dat;
		Thread m_ui;
		Exception m_ended;
		readonly List<Func<Form, bool>> m_answers = new List<Func<Form, bool>>();
		readonly HashSet<Form> m_seen = new HashSet<Form>(), m_stray = new HashSet<Form>();

		public void Start()
		{
			Current = this;
			var ready = new ManualResetEvent(false);
			Exception failed = null;
			m_ui = new Thread(() =>
			{
				var timer = new System.Windows.Forms.Timer { Interval = 200 };
				// Mono fires no tick while the timer's own Tick handler runs (Timer.Busy): a dialog an answer opens
				// (a file dialog behind a form's button) would wait unanswered in it, so the tick only posts the answering.
				timer.Tick += (s, e) => { if (Window != null && Window.IsHandleCreated) Window.BeginInvoke((Action)AnswerForms); else AnswerForms(); };
				timer.Start();
				try { StartProgram(); }
				catch (Exception ex) { failed = ex; ready.Set(); return; }
				Window.Shown += (s, e) => { Application.DoEvents(); StartErrors = Rec.Errors.ToList(); ready.Set(); };
				try { Application.Run(Window); }
				catch (Exception ex) { m_ended = ex; } // under Mono an exception in a timer's tick ends the loop
			});
			m_ui.Name = "UI " + AppDomain.CurrentDomain.GetData("dat"); // as the thread dump names it
			m_ui.SetApartmentState(ApartmentState.STA);
			m_ui.IsBackground = true;
			m_ui.Start();
			if (!ready.WaitOne(300000)) throw new TimeoutException("the program did not start");
			if (failed != null) throw new Exception("start failed", failed);
		}

		static string ProgramDir()
		{
			var here = AppDomain.CurrentDomain.BaseDirectory; // the tests' folder (this assembly runs from a copy)
			return new[] { here, Path.Combine(here, ".."), Path.Combine(here, "..", "Debug") }.Select(Path.GetFullPath)
				.First(d => File.Exists(Path.Combine(d, "StratNav.dat")) && File.Exists(Path.Combine(d, "StratNav.exe.config")));
		}

		static void Define<T>(ISettingsRegister r, string name, T value) =>
			r.AddDefinition(new UserSettingsDefinition<T>(name, SettingsScope.User, value));

		void StartProgram()
		{
			var central = Central.Instance;
			// Main's services (Program.cs 2a-2g), the error handler and consoles record instead of showing boxes
			central.Set(Sole.ErrorHandler, (IErrorHandler)Rec);
			central.Set(Sole.Console, (IConsole)Rec);
			central.Set(Sole.LocaleConsole, (IConsole)Rec);
			central.SetInformation(new StandaloneServiceInformation<IReadOnlyCatalog>(Sole.Catalog, () => new StratNav.Frame.Katalog.Katalog()));
			central.SetInformation(new StandaloneServiceInformation<ILocalizeString>(Sole.Translator, () => new DesignTimeStrings()));
			central.SetInformation(new StandaloneServiceInformation<ISwitchConverter>(Switch.SwitchConverter, () => new Evdavik.AppComposition.Markup.SwitchConverter()));
			central.SetInformation(new StandaloneServiceInformation<ISettingsRegister>(My.SettingsRegister, () => new My()));
			central.SetInformation(new StandaloneServiceInformation<IResourceCulture>(Sole.Resources, () => new Evdavik.GlobalRes.Resources()));
			var r = central.Get<ISettingsRegister>(My.SettingsRegister);
			Define(r, RecentFileList.DefaultSettingsName.Name, new RecentFileList());
			Define(r, RIKOProgram.ConfigStackSettings.Name, new ConfigStack());
			Define(r, RIKOProgram.SelectedLicenseIdSettings.Name, string.Empty);
			Define(r, FavoriteFolder.DefaultSettingsName.Name, new FavoriteFolder("Favoriten"));
			Define(r, FileHandlingOptions.DefaultSettingsName.Name, new FileHandlingOptions());
			Define(r, Evdavik.Render.PrintManager.SettingsKey.Name, new System.Drawing.Printing.PageSettings());
			Define(r, WindowOptions.DefaultSettingsName.Name, new WindowOptions());
			Define(r, TreeOptions.DefaultSettingsName.Name, new TreeOptions());
			Define<Setupoptions>(r, RIKOProgram.SetupSettings.Name, null);
			Define(r, Evdavik.Commands.UserTableSettings.DefaultSettingsName.Name, new Evdavik.Commands.UserTableSettings());
			Define(r, QuantilManager.DefaultSettingsName.Name, new QuantilManager());
			Define(r, RNCSettings.DefaultSettingsKey.Name, new RNCSettings());
			Define(r, NiveauContent.DefaultSettingsName.Name, new NiveauContent());
			Define(r, "Proxy", new ProxySettings());
			Define(r, Evdavik.Aggr.SimOptions.DefaultSettingsName.Name, new Evdavik.Aggr.SimOptions());
			Define(r, Evdavik.Aggr.GeneralOptions.DefaultSettingsName.Name, new Evdavik.Aggr.GeneralOptions());
			Define(r, Evdavik.Aggr.PrintOptions.DefaultSettingsName.Name, new Evdavik.Aggr.PrintOptions());
			Define(r, teldarel.data.GewichteFinanzrating.DefaultSettingsName.Name, new teldarel.data.GewichteFinanzrating());
			Define(r, norlebex.Risiken.Options.RiskExportSettings.DefaultSettingsName.Name, new norlebex.Risiken.Options.RiskExportSettings());
			r.SetSettings(central, new TestSettings(), "LocalFileSettingsProvider");

			// the licence configuration InitKatalog requires (a *.dat above LocalUserAppDataPath)
			var licenceDir = Path.GetFullPath(Path.Combine(Application.LocalUserAppDataPath, ".."));
			if (!Directory.EnumerateFiles(licenceDir, "*.dat").Any())
				File.WriteAllText(Path.Combine(licenceDir, "licence.dat"), "<?xml version=\"1.0\"?><Licence />");

			// the module assemblies the configuration names, loaded from the test's folder (LoadModules
			// looks for files next to the host program, which is the test runner here)
			Dir = ProgramDir();
			Dat = Path.Combine(Dir, (string)AppDomain.CurrentDomain.GetData("dat") ?? "StratNav.dat");
			var spec = new StratNav.Frame.Katalog.KatalogSpecification();
			spec.Add(Evdavik.Aggr.Catalogs.Application);
			var raw = new StratNav.Frame.Katalog.RawKatalog(spec);
			raw.ReadXMLFiles(Dat);
			var app = raw.TryLoadUnused(spec["Application"]).GetObject<AppSetup>();
			foreach (var m in app.Modules)
				try { System.Reflection.Assembly.Load(m.assemblyname); } catch (FileNotFoundException) { } // the program reports a module not built

			// Main after the check
			Program = new RIKOProgram();
			Program.ConfigLoader.ConfigOverride = Dat;
			Program.Init();
			Window = new MainWindow(new string[0]);
			Window.Commands = central.Get<Evdavik.Commands.CommandAgent>(NavBase.Program.CommandsKey);
			Window.Navigator = central.Get<Evdavik.Commands.FavHistNav.NavigationGovernor>(NavBase.Program.NavigatorKey);
			Window.NodeResolver = new Evdavik.Nodes.NodeResolver(Window.TreeView1, NavBase.Program.CurrentDocument);
			Window.Load += Program.OnMainWindowLoad;
			Program.InitMenu();
			// Under Mono (Xvfb) the domain's appSettings read empty after a clipboard copy (EditCopy); the update
			// service reads its address (CheckForUpdateUrl) once, so it is read here while they are intact.
			Assert.NotNull(Evdavik.InternetUpdate.CheckForUpdateService.SURL);
		}

		/// <summary>The next modal forms that open are handed to these answers in turn; an answer returns false for a form it does not take.</summary>
		public void Answer(params Func<Form, bool>[] answers) => m_answers.AddRange(answers);

		public int PendingAnswers => m_answers.Count;

		void AnswerForms()
		{
			foreach (var f in Application.OpenForms.Cast<Form>().ToList())
				if (f != Window && f.Visible && f.Modal && !m_seen.Contains(f))
				{
					if (m_answers.Count > 0)
					{
						// taken before it runs, so a dialog the answer opens goes to the next answer (a later tick)
						var answer = m_answers[0];
						m_answers.RemoveAt(0);
						m_seen.Add(f);
						bool taken = false;
						try { taken = answer(f); }
						finally { if (!taken) { m_answers.Insert(0, answer); m_seen.Remove(f); } }
					}
					else if (!m_stray.Add(f))
					{
						// a dialog no test expects: recorded as an error and closed, so the command returns
						Rec.Errors.Add(new Exception("Unexpected dialog " + Describe(f)));
						f.DialogResult = DialogResult.Cancel;
						f.Close();
						m_seen.Add(f);
					}
				}
		}

		static string Describe(Form f) => f.GetType().FullName + ": " + f.Text + " " + string.Join(" | ", All(f).Select(c => c.Text).Concat(f.GetType().GetFields(System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
			.Where(x => x.FieldType == typeof(string)).Select(x => (string)x.GetValue(f))).Where(t => !string.IsNullOrEmpty(t)));

		/// <summary>Runs on the UI thread; a test fails rather than hangs on a form nobody answers: the modal forms still open are named and closed, so the next calls run.</summary>
		public T Ui<T>(Func<T> f, int seconds = 120)
		{
			if (m_ended != null) throw new InvalidOperationException("the UI thread ended on " + m_ended);
			var ar = Window.BeginInvoke(f);
			if (!ar.AsyncWaitHandle.WaitOne(seconds * 1000))
			{
				var close = Window.BeginInvoke((Func<string>)(() =>
				{
					m_answers.Clear();
					var open = Application.OpenForms.Cast<Form>().Where(x => x != Window && x.Modal).ToList();
					var named = string.Join("; ", open.Select(Describe));
					foreach (var x in open) { x.DialogResult = DialogResult.Cancel; x.Close(); }
					return named;
				}));
				throw new TimeoutException("UI call did not return; open: " + (close.AsyncWaitHandle.WaitOne(10000) ? (string)Window.EndInvoke(close) : "(the UI thread does not answer)" + (m_ended != null ? "; it ended on " + m_ended : UiStack())));
			}
			return (T)Window.EndInvoke(ar);
		}

		public void Ui(Action a, int seconds = 120) => Ui(() => { a(); return 0; }, seconds);

		[System.Runtime.InteropServices.DllImport("libc")] static extern int dup(int fd);
		[System.Runtime.InteropServices.DllImport("libc")] static extern int dup2(int fd, int fd2);
		[System.Runtime.InteropServices.DllImport("libc")] static extern int close(int fd);

		/// <summary>Where the UI thread stands, from the thread dump Mono writes to standard output on SIGQUIT (here into a file).</summary>
		string UiStack()
		{
			try
			{
				var file = Path.GetTempFileName();
				using (var fs = new FileStream(file, FileMode.Append))
				{
					int saved = dup(1);
					dup2((int)fs.SafeFileHandle.DangerousGetHandle(), 1);
					System.Diagnostics.Process.Start("kill", "-QUIT " + System.Diagnostics.Process.GetCurrentProcess().Id).WaitForExit();
					Thread.Sleep(2000);
					dup2(saved, 1);
					close(saved);
				}
				var dump = File.ReadAllText(file);
				int at = dump.IndexOf("\"" + m_ui.Name + "\""), end = at < 0 ? -1 : dump.IndexOf("\n\n", at);
				return at < 0 ? "" : "\n" + dump.Substring(at, (end < 0 ? dump.Length : end) - at);
			}
			catch (Exception ex) { return " (no stack: " + ex.Message + ")"; }
		}

		/// <summary>Runs a command as its menu item does (the item's click calls the command's handler); returns the errors it reported.</summary>
		public List<Exception> Command(string name, int seconds = 120)
		{
			var before = Rec.Errors.Count;
			var handler = Central.Instance.Get(NavBase.Program.CommandsKey)[name].Handler;
			Assert.NotNull(handler);
			try
			{
				Ui(() => handler(null, EventArgs.Empty), seconds);
				Ui(() => Application.DoEvents());
			}
			finally { Ui(() => m_answers.Clear()); } // answers a command did not take do not go to the next one
			return Rec.Errors.Skip(before).ToList();
		}

		/// <summary>Selects the tree node with this text (so it is the current node and shows its page).</summary>
		public void Select(string text) => Ui(() => // a node's text, or its path below the root ("Folder\Node")
		{
			var node = Nodes(Window.TreeView1.Nodes).First(n => text.Contains("\\") ? n.FullPath.EndsWith("\\" + text) : n.Text == text);
			Window.TreeView1.SelectedNode = node;
			Application.DoEvents();
			Assert.Same(node, Program.CurrentNode);
		});

		static IEnumerable<TreeNode> Nodes(TreeNodeCollection c) => c.Cast<TreeNode>().SelectMany(n => new[] { n }.Concat(Nodes(n.Nodes)));

		/// <summary>An answer that takes any form: notes its type and confirms it (its AcceptButton, else DialogResult OK).</summary>
		public static Func<Form, bool> Ok(List<Form> seen) => f =>
		{
			seen.Add(f);
			if (!Press(f)) f.DialogResult = DialogResult.OK;
			return true;
		};

		/// <summary>Clicks the form's button with this text (ignoring '&amp;'), or its AcceptButton.</summary>
		public static bool Press(Form f, string text = null)
		{
			var b = text == null ? f.AcceptButton as IButtonControl : All(f).OfType<ButtonBase>().FirstOrDefault(x => x.Text.Replace("&", "") == text) as IButtonControl;
			if (b == null) return false;
			b.PerformClick();
			return true;
		}

		public static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

		/// <summary>Keys as the message loop hands them to the control in focus: key down, its character (a letter's or digit's), key up.</summary>
		public static void TypeKeys(params object[] keys)
		{
			var wndProc = typeof(Control).GetMethod("WndProc", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
			void Send(int msg, int w)
			{
				var c = All(Current.Window).First(x => x.Focused);
				var m = System.Windows.Forms.Message.Create(c.Handle, msg, (IntPtr)w, IntPtr.Zero);
				if (c.PreProcessControlMessage(ref m) != PreProcessControlState.MessageProcessed) wndProc.Invoke(c, new object[] { m });
			}
			foreach (var k in keys.SelectMany(k => k is string t ? t.Cast<object>() : new[] { k }))
			{
				int code = k is char ch ? char.ToUpperInvariant(ch) : (int)k;
				Send(0x100, code);
				if (k is char) Send(0x102, (char)k);
				Send(0x101, code);
				Application.DoEvents();
			}
		}

		/// <summary>Mono's file dialogs are forms: types the file name into its name box and presses Open/Save.</summary>
		public static Func<Form, bool> FileDialog(string file) => f =>
		{
			var box = All(f).OfType<ComboBox>().FirstOrDefault(c => c.DropDownStyle == ComboBoxStyle.DropDown);
			if (box == null || f.AcceptButton == null) return false;
			box.Text = file;
			f.AcceptButton.PerformClick();
			return true;
		};

		public void Stop()
		{
			try { Ui(() => Application.ExitThread(), 10); } catch { }
		}

		class TestSettings : System.Configuration.ApplicationSettingsBase { }
	}
}
