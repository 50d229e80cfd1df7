using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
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
	/// <summary>
	/// The program's start (079): what Main does after the licence check, with the shipped configuration (StratNav.dat, packed from 079_StratNav/config).
	/// Needs the ProjectReference ../../079_StratNav/src/StratNav.csproj.
	/// </summary>
	public class StratNavStartTests
	{
		class Recorder : IConsole, IErrorHandler
		{
			public readonly List<string> Lines = new List<string>();
			public readonly List<Exception> Errors = new List<Exception>();
			public void Log(string message, ConsoleCategory category) => Lines.Add(message);
			public void Prompt(string message, ConsoleCategory category) => Lines.Add(message);
			public ConsoleResult Question(string message, ConsoleResult possibleResults, ConsoleCategory category) => ConsoleResult.Cancel;
			public void Status(StatusMessage message) { }
			public void ReportError(Exception ex) => Errors.Add(ex);
		}

		static string ProgramDir()
		{
			var here = Path.GetDirectoryName(typeof(StratNavStartTests).Assembly.Location);
			return new[] { here, Path.Combine(here, ".."), Path.Combine(here, "..", "Debug") }.Select(Path.GetFullPath)
				.First(d => File.Exists(Path.Combine(d, "StratNav.dat")) && File.Exists(Path.Combine(d, "StratNav.exe.config")));
		}

		static void Define<T>(ISettingsRegister r, string name, T value) =>
			r.AddDefinition(new UserSettingsDefinition<T>(name, SettingsScope.User, value));

		[Fact]
		public void AfterTheLicenceCheck_ShippedConfiguration_OpensMainWindowWithTreeAndMenu()
		{
			var central = Central.Instance;
			var rec = new Recorder();
			// Main's services (Program.cs 2a-2f), the error handler and consoles record instead of showing boxes
			central.Set(Sole.ErrorHandler, (IErrorHandler)rec);
			central.Set(Sole.Console, (IConsole)rec);
			central.Set(Sole.LocaleConsole, (IConsole)rec);
			central.SetInformation(new StandaloneServiceInformation<IReadOnlyCatalog>(Sole.Catalog, () => new StratNav.Frame.Katalog.Katalog()));
			central.SetInformation(new StandaloneServiceInformation<ILocalizeString>(Sole.Translator, () => new DesignTimeStrings()));
			central.SetInformation(new StandaloneServiceInformation<ISwitchConverter>(Switch.SwitchConverter, () => new Evdavik.AppComposition.Markup.SwitchConverter()));
			central.SetInformation(new StandaloneServiceInformation<ISettingsRegister>(My.SettingsRegister, () => new My()));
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
			var dat = Path.Combine(ProgramDir(), "StratNav.dat");
			var spec = new StratNav.Frame.Katalog.KatalogSpecification();
			spec.Add(Evdavik.Aggr.Catalogs.Application);
			var raw = new StratNav.Frame.Katalog.RawKatalog(spec);
			raw.ReadXMLFiles(dat);
			var app = raw.TryLoadUnused(spec["Application"]).GetObject<AppSetup>();
			foreach (var m in app.Modules)
				System.Reflection.Assembly.Load(m.assemblyname);

			// Main after the check
			var program = new RIKOProgram();
			program.ConfigLoader.ConfigOverride = dat;
			program.Init();
			Assert.False(program.abort);
			Assert.Empty(rec.Errors);

			var window = new MainWindow(new string[0]);
			window.Commands = central.Get<Evdavik.Commands.CommandAgent>(NavBase.Program.CommandsKey);
			window.Navigator = central.Get<Evdavik.Commands.FavHistNav.NavigationGovernor>(NavBase.Program.NavigatorKey);
			window.NodeResolver = new Evdavik.Nodes.NodeResolver(window.TreeView1, NavBase.Program.CurrentDocument);
			window.Load += program.OnMainWindowLoad;
			program.InitMenu();
			window.Show();
			Application.DoEvents();
			try
			{
				Assert.Same(window, NavBase.Program.MainWindow);
				Assert.Equal("Risikokompass", window.TreeView1.Nodes[0].Text);
				Assert.True(window.TreeView1.Nodes[0].Nodes.Count > 0);
				var menus = window.MainMenuStrip.Items.Cast<ToolStripItem>().Select(i => i.Text).ToList();
				Assert.Equal(new[] { "&Datei", "&Bearbeiten", "E&xtras", "&Hilfe" }, menus);
				Assert.Empty(rec.Errors);
			}
			finally { window.Close(); window.Dispose(); }
		}

		class TestSettings : System.Configuration.ApplicationSettingsBase { }
	}
}
