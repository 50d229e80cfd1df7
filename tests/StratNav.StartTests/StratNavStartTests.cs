/*
 * Checks that the program, started by a shared fixture, opens its main window with the tree and
 * menus, and loads its modules so that nodes, reports and catalogue entries come from the expected
 * assemblies. It also checks that a failing setup pass gives the console back. Each public fact
 * passes a static method's name to F.Run, and that method does the checks. The static methods
 * reach the running program through ProgramHost.Current and touch the window only inside P.Ui. The
 * retry collection starts the program from a copy of StratNav.dat in the temp folder.
 */
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>
	/// The program's start (079): what Main does after the licence check, with the shipped configuration
	/// (see <see cref="ProgramHost"/>). Needs the ProjectReference ../../079_StratNav/src/StratNav.csproj.
	/// </summary>
	[Collection("Program")]
	public class StratNavStartTests
	{
		readonly ProgramFixture F;
		public StratNavStartTests(ProgramFixture f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		[Fact]
		public void AfterTheLicenceCheck_ShippedConfiguration_OpensMainWindowWithTreeAndMenu() => F.Run(GetType(), nameof(OpensMainWindowWithTreeAndMenu));
		static void OpensMainWindowWithTreeAndMenu()
		{
			// The retry test shows InitKatalog setting abort when setup fails, so false here means
			// the start went through.
			Assert.False(P.Program.abort);
			P.Ui(() =>
			{
				// Window state is read inside P.Ui, on the thread that owns the controls.
				Assert.Same(P.Window, NavBase.Program.MainWindow);
				Assert.Equal("Risikokompass", P.Window.TreeView1.Nodes[0].Text);
				Assert.True(P.Window.TreeView1.Nodes[0].Nodes.Count > 0);
				var menus = P.Window.MainMenuStrip.Items.Cast<ToolStripItem>().Select(i => i.Text).ToList();
				Assert.Equal(new[] { "&Datei", "&Bearbeiten", "E&xtras", "&Hilfe" }, menus);
			});
			Assert.Empty(P.StartErrors);
		}

		[Fact]
		public void ShippedConfiguration_LoadsEveryModule_TheirNodesReportsAndCataloguesAreFound() => F.Run(GetType(), nameof(LoadsEveryModule));
		static void LoadsEveryModule()
		{
			var modules = Evdavik.Central.Instance.Get(Evdavik.AppComposition.Markup.AppSetup.LoadedModules);
			// Gives the simple name of the assembly that defines the entry's type; an unknown name
			// throws from the dictionary indexer.
			string Of(System.Collections.Generic.IReadOnlyDictionary<string, Evdavik.AppComposition.Markup.AppEnum> k, string name) => k[name].type.Assembly.GetName().Name;
			Assert.Equal("GesamtRisiko", Of(modules.NodeKatalog, "GesamtRisikoInput"));
			Assert.Equal("norlebex.StraPos", Of(modules.NodeKatalog, "BSC"));
			Assert.Equal("norlebex.Wind", Of(modules.ReportKatalog, "ZinsErgebnisWind"));
			Assert.Equal("norlebexCLibua", Of(modules.ReportKatalog, "REPCLIBUA1"));
			Assert.Equal("norlebex.Holding", Of(modules.GetKatalog("Frame"), "Holding"));
			var catalog = Evdavik.Central.Instance.Get(Evdavik.Sole.Catalog);
			Assert.Equal("norlebex.StraPos.Strategien", catalog.Get<object>("NORLEBEX.Strategien").GetType().FullName);
			Assert.Equal("norlebex.FinanzNav.definition.SoftFacts", catalog.Get<object>("RN.SoftFacts").GetType().FullName);
			Assert.Equal("norlebex.FRegeln.Faustregeln", catalog.Get<object>("NORLEBEX.Faustregeln").GetType().FullName);
			// the modules' tree entries and, in a new document, their extensions' members
			System.Collections.Generic.IEnumerable<TreeNode> All(TreeNodeCollection c) => c.Cast<TreeNode>().SelectMany(n => new[] { n }.Concat(All(n.Nodes)));
			// The local All flattens the tree depth-first, parent before children, so labels at
			// any depth are found.
			var labels = P.Ui(() => All(P.Window.TreeView1.Nodes).Select(n => n.Text).ToList());
			Assert.Contains("Windpark", labels);
			Assert.Contains("Faustregeln", labels);
			Assert.Contains("Finanzmarktrisiko", labels);
			// The recording console answers No to any question FileNew asks.
			P.Rec.Reply = Evdavik.ConsoleResult.No;
			// Command returns the errors it reported, so an empty result means FileNew ran
			// cleanly.
			Assert.Empty(P.Command("FileNew"));
			P.Ui(() =>
			{
				var doc = NavBase.Program.CurrentDocument;
				Assert.IsType<norlebex.Wind.Windpark>(doc["NORLEBEX.Wind"]);
				Assert.NotNull(doc["NORLEBEX.FR"]);
				Assert.IsType<Evdavik.Survey.SurveyResults>(doc["NORLEBEX.Survey"]);
			});
		}
	}

	/// <summary>The program started once more with the shipped configuration (a copy, run from a folder of its own), for a setup pass that fails.</summary>
	public class ProgramFixtureRetry : ProgramFixture
	{
		public ProgramFixtureRetry() : base(Copy()) { }
		static string Copy()
		{
			// A fixed name in the temp folder; the copy overwrites it on each run.
			var dat = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "StratNavRetry.dat");
			// The source is the StratNav.dat in the Debug folder that sits beside the test
			// assembly's folder.
			System.IO.File.Copy(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(typeof(ProgramFixture).Assembly.Location), "..", "Debug", "StratNav.dat"), dat, true);
			return dat;
		}
	}

	[CollectionDefinition("ProgramRetry")]
	public class ProgramCollectionRetry : ICollectionFixture<ProgramFixtureRetry> { }

	[Collection("ProgramRetry")]
	public class StratNavRetryTests
	{
		readonly ProgramFixtureRetry F;
		public StratNavRetryTests(ProgramFixtureRetry f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		[Fact]
		public void SetupFailingWhilePromptsAreCollected_GivesTheConsoleBack() => F.Run(GetType(), nameof(GivesTheConsoleBack));
		static void GivesTheConsoleBack()
		{
			var bad = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "StratNavRetry.xml"); // over the shipped configuration: an unknown culture
			// The culture xx-Nowhere is unknown, so applying this file makes the setup pass fail.
			System.IO.File.WriteAllText(bad, "<?xml version=\"1.0\"?><AppSetup><culture>xx-Nowhere</culture></AppSetup>");
			P.Ui(() =>
			{
				// With the override cleared, the configuration comes from the stack's user files
				// set below.
				P.Program.ConfigLoader.ConfigOverride = null;
				var stack = Evdavik.Services._CentralServices.Settings(Evdavik.Central.Instance).Get(RIKOProgram.ConfigStackSettings);
				stack.UserFiles.Clear();
				// The shipped file comes first and the bad file is added over it.
				stack.UserFiles.Add(new StratNav.Frame.Config.ConfigItem(P.Dat));
				stack.UserFiles.Add(new StratNav.Frame.Config.ConfigItem(bad));
				// Cancel in the next dialog means no other configuration is picked, so InitKatalog
				// has nothing to retry with.
				P.Answer(f => { f.DialogResult = DialogResult.Cancel; return true; }); // no other configuration chosen
				P.Program.InitKatalog();
				Assert.True(P.Program.abort);
				// After the failure, the recording console is again the one registered as Console.
				Assert.Same(P.Rec, Evdavik.Central.Instance.Get(Evdavik.Sole.Console));
			});
		}
	}
}
