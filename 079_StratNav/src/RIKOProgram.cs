/*
 * Builds the application's startup on top of NavBase.Program, keeping its shared state in
 * Central.Instance. InitKatalog runs configuration passes: it resolves the config stack and the
 * license .dat file, loads them into the central catalog, and applies the culture, early-bound
 * switches and splash screen. A failed pass is reported and offers the config file dialog, and
 * cancelling that dialog sets abort. InitDocument registers the configured document extensions
 * plus DIE and then calls InitJA, which derives fluctuation and quantile definitions from the JA
 * configuration. InitManager, InitModules and InitMenu bind the document handler, the commands,
 * the random generators and the menu.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BasicApp;
using Evdavik.Commands;
using Evdavik.DynXML;
using Evdavik.Services;
using StratNav.Forms;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

namespace StratNav
{
	[SuppressMessage("ReSharper", "LocalizableElement")]
	public class RIKOProgram : NavBase.Program
	{
		/// <summary>
		/// Typed keys into Central's settings store; each string is the settings name that the
		/// value is stored under, converted implicitly to the key type.
		/// </summary>
		public static readonly SettingsKey<Setupoptions> SetupSettings = "Setup";
		public static readonly SettingsKey<Frame.Config.ConfigStack> ConfigStackSettings = "ConfigStack";
		public static readonly SettingsKey<string> SelectedLicenseIdSettings = "SelectedLicenseId";

		/// <summary>
		/// DocumentInfo.configversion returns this value and DIE.AfterLoadData parses it with new
		/// System.Version, so it must be a dotted number with at least major and minor parts, such
		/// as 1.0.0, or loading a document throws.
		/// </summary>
		[Evdavik.Infrastructure.Attributes.ExternalSwitch("Konfigurations-Version (1.0.0)", Category = "Application", ExplicitFullName = "teldarel.kmu.RIKOProgram.ConfigurationVersion")]
		public static string ConfigurationVersion { get; set; }

		public static Evdavik.Framework.Katalog.IKatalog MainKatalog => Central.Instance.Catalog();
		public override bool navigationright => GeneralOptions.CurrentInstance.navigationright;

		/// <summary>
		/// Reads and writes the shared percent format field of teldarel.common.numberformat
		/// directly, so a new value affects everything that formats through that field.
		/// </summary>
		[Evdavik.Infrastructure.Attributes.ExternalSwitch("percentformat", ExplicitFullName = "teldarel.kmu.RIKOProgram.percentformat", Category = "Application")]
		public static string percentformat
		{
			get {
				return teldarel.common.numberformat.m_percent;
			}
			set {
				// A null or empty switch value is ignored and the current format stays in place.
				if (!string.IsNullOrEmpty(value))
					teldarel.common.numberformat.m_percent = value;
			}
		}

		[Evdavik.Infrastructure.Attributes.ExternalSwitch("unitlessformat", ExplicitFullName = "teldarel.kmu.RIKOProgram.unitlessformat", Category = "Application")]
		public static string unitlessformat
		{
			get {
				return teldarel.common.numberformat.m_unitless;
			}
			set {
				// As with percentformat, an empty value keeps the existing unitless format.
				if (!string.IsNullOrEmpty(value))
					teldarel.common.numberformat.m_unitless = value;
			}
		}

		protected RIKOCommands m_riko;
		private Frame.Config.ConfigLoader m_configLoader;
		/// <summary>
		/// Cleared whenever startsplash creates the splash window; InitKatalog checks it right
		/// after startsplash, and when it is set the pass asks for another config file instead of
		/// loading the setup.
		/// </summary>
		private bool retryconfig;

		/// <summary>
		/// Progress and section that StartupStep buffers while no splash window exists; startsplash
		/// shows them once it creates the window.
		/// </summary>
		double m_statuppercent;
		string m_startupsection;

		static RIKOProgram()
		{
			new System.CodeDom.CodeArrayCreateExpression();
		}

		public RIKOProgram()
		{
			// The loader that InitKatalog uses through the ConfigLoader property to fill the raw
			// catalog.
			m_configLoader = new Frame.Config.ConfigLoader();
		}

		public Frame.Config.ConfigLoader ConfigLoader => m_configLoader;

		[Evdavik.Infrastructure.Attributes.ExternalSwitch("QuantilErgebnisVorSteuer", ExplicitFullName = "teldarel.kmu.RIKOProgram.QuantilErgebnisVorSteuer")]
		public static bool QuantilErgebnisVorSteuer { get; set; } = true;

		[Evdavik.Infrastructure.Attributes.ExternalSwitch("Modul", ExplicitFullName = "teldarel.kmu.RIKOProgram.M", Category = "Application")]
		public static string M { get; set; } = "3";

		/// <summary>
		/// The four splash switches are read only when startsplash builds FormProgressStartup, so
		/// later changes don't reach an open splash window.
		/// </summary>
		[Evdavik.Infrastructure.Attributes.ExternalSwitch("Splash-Backround", ExplicitFullName = "teldarel.kmu.RIKOProgram.SplashBackground", Category = "Risikokompass")]
		public static Color SplashBackground { get; set; } = Color.LightSteelBlue;

		[Evdavik.Infrastructure.Attributes.ExternalSwitch("Splash-Fontname", ExplicitFullName = "teldarel.kmu.RIKOProgram.SplashFontName", Category = "Risikokompass")]
		public static string SplashFontName { get; set; } = "Arial";

		[Evdavik.Infrastructure.Attributes.ExternalSwitch("Splash-Logo-Centered", ExplicitFullName = "teldarel.kmu.RIKOProgram.SplashLogoCentered", Category = "Risikokompass")]
		public static bool SplashLogoCentered { get; set; } = false;

		[Evdavik.Infrastructure.Attributes.ExternalSwitch("Splash-Textcolor", ExplicitFullName = "teldarel.kmu.RIKOProgram.SplashTextColor", Category = "Risikokompass")]
		public static Color SplashTextColor { get; set; } = SystemColors.ControlText;

		/// <summary>
		/// Takes the first file ending in ".dat" (case-sensitive, in enumeration order) from the
		/// parent folder of the per-user local app data path as the stack's license file. With no
		/// such file it throws, and InitKatalog treats that as a failed pass and offers the config
		/// file dialog.
		/// </summary>
		private static void AddLicenseConfiguration(Frame.Config.ConfigStack configstack)
		{
			var dtFileName = Directory.EnumerateFiles(Path.Combine(System.Windows.Forms.Application.LocalUserAppDataPath, "..")).FirstOrDefault(filename => filename.EndsWith(".dat"));

			if (dtFileName != null)
			{
				configstack.LicenseFile = new Frame.Config.ConfigItem(dtFileName);
				return;
			}

			throw new InvalidOperationException("No LicenseFile while LicenseCheck is enabled!");
		}

		/// <summary>
		/// Replaces all user files of the stored config stack with the single file the user picks;
		/// a cancelled dialog returns false and leaves the stack untouched. With LoadDelayed the
		/// "LoadDelayed" text goes to the console as an Error prompt, and
		/// Properties.Settings.Default is saved before returning true.
		/// </summary>
		public bool ChooseConfig(bool LoadDelayed)
		{
			var o = new System.Windows.Forms.OpenFileDialog()
			{
				CheckFileExists = true,
				CheckPathExists = true,
				Filter = "Config-Dateien (*.dat)|*.dat|Alle Dateien (*.*)|*.*",
				FilterIndex = 0,
				Title = Central.Instance.Translator()["ChooseConfig"]
			};

			if (o.ShowDialog() != System.Windows.Forms.DialogResult.OK)
				return false;

			var stack = Central.Instance.Settings().Get(ConfigStackSettings);
			stack.UserFiles.Clear();
			stack.UserFiles.Add(new Frame.Config.ConfigItem(o.FileName));

			if (LoadDelayed)
				Central.Instance.Console().Prompt(Central.Instance.Translator()["LoadDelayed"], ConsoleCategory.Error);

			Properties.Settings.Default.Save();
			return true;
		}

		/// <summary>
		/// Same contract as ChooseConfig, but the editing happens in FormConfigStack. The form
		/// receives the stored stack's UserFiles and the license file name, which is null when no
		/// license file is set.
		/// </summary>
		public bool ChooseConfigStack(bool LoadDelayed)
		{
			var stack = Central.Instance.Settings().Get(ConfigStackSettings);
			var form = new FormConfigStack();
			form.SetData(stack.UserFiles, stack.LicenseFile?.FileName);
			if (form.ShowDialog() != System.Windows.Forms.DialogResult.OK) return false;
			if (LoadDelayed) Central.Instance.Console().Prompt(Central.Instance.Translator()["LoadDelayed"], ConsoleCategory.Error);
			Properties.Settings.Default.Save();
			return true;
		}

		private void CmdFileSave()
		{
			// Looks up the handler from Central at call time; InitManager registers it under
			// DocumentHandlerKey and binds this method to the FileSave command.
			Central.Instance.Get(NavBase.Program.DocumentHandlerKey).CmdFileSave();
		}

		/// <summary>
		/// Holds the values that are XML-serialized with a document. Its getters report the running
		/// program, the current user config files and ConfigurationVersion, and its setters store
		/// what was read separately, so a loaded document keeps both sides.
		/// </summary>
		public class DocumentInfo : Evdavik.Documents.BaseDocumentInfo
		{
			public override string appname
			{
				get { return System.Windows.Forms.Application.ProductName; }
				set { readingappname = value; }
			}

			public override string appversion
			{
				get { return System.Windows.Forms.Application.ProductVersion; }
				set { readingappversion = value; }
			}

			private string[] m_writtenbyconfigfilenames;

			[XmlElement("configfile")]
			public string[] configfilenames
			{
				// Always returns the current stack's file names, never the names read from the
				// file; those are kept only in WrittenByConfigFileNames.
				get => Central.Instance.Settings().Get(ConfigStackSettings).UserFiles.Select(x => x.FileName).ToArray();
				set { m_writtenbyconfigfilenames = value; }
			}

			public override string configversion
			{
				// Reading a document passes the stored value to the base class, while this getter
				// keeps returning ConfigurationVersion; DIE compares the two.
				get { return ConfigurationVersion; }
				set { base.configversion = value; }
			}

			[XmlIgnore]
			public string[] WrittenByConfigFileNames => m_writtenbyconfigfilenames;
		}

		/// <summary>
		/// Creates one instance per entry of the loaded modules' OptionsPage catalog. A null
		/// instance is reported in a message box and skipped, and an instance that isn't an
		/// OptionsPageDefinition is skipped silently. A definition is added only when its name
		/// equals the catalog entry's name; otherwise both names are shown.
		/// </summary>
		protected override void InitOptionsPages()
		{
			foreach (var page in Central.Instance.Get(Evdavik.AppComposition.Markup.AppSetup.LoadedModules).GetKatalog("OptionsPage").Values)
			{
				var o = page.CreateInstance();
				if (o == null)
				{
					System.Windows.Forms.MessageBox.Show("Could not create Instance of Options Page " + page.Description + " (" + page.Name + ")");
					continue;
				}

				if (!(o is OptionsPageDefinition p)) continue;
				if (p.name == page.Name)
					Central.Instance.Get(NavBase.Program.OptionsPageManagerKey).AddPage(p);
				else
					System.Windows.Forms.MessageBox.Show("PageDefinition-Name differs from PageDefinition-Attribute " + p.name + "<>" + page.Name);
			}
		}

		public override void IniReg()
		{
			// The command agent must already be registered under CommandsKey, since RIKOCommands
			// receives it here.
			m_riko = new RIKOCommands() {Commands = Central.Instance.Get(NavBase.Program.CommandsKey)};
			ErrorHandler.Stacktrace = true;
		}

		public override void InitColors()
		{
			base.InitColors();
			// Ten named colors, MRC0 to MRC9, registered after the base colors and running from
			// green through yellow and orange to red.
			Evdavik.BaseCtrl.BaseColors.set_Item("MRC0", Color.Green);
			Evdavik.BaseCtrl.BaseColors.set_Item("MRC1", Color.LightGreen);
			Evdavik.BaseCtrl.BaseColors.set_Item("MRC2", Color.GreenYellow);
			Evdavik.BaseCtrl.BaseColors.set_Item("MRC3", Color.YellowGreen);
			Evdavik.BaseCtrl.BaseColors.set_Item("MRC4", Color.Yellow);
			Evdavik.BaseCtrl.BaseColors.set_Item("MRC5", Color.LightGoldenrodYellow);
			Evdavik.BaseCtrl.BaseColors.set_Item("MRC6", Color.DarkOrange);
			Evdavik.BaseCtrl.BaseColors.set_Item("MRC7", Color.Orange);
			Evdavik.BaseCtrl.BaseColors.set_Item("MRC8", Color.Red);
			Evdavik.BaseCtrl.BaseColors.set_Item("MRC9", Color.LightCoral);
		}

		public override void InitCulture()
		{
		}

		/// <summary>
		/// Registers every extension named in the application setup that the loaded modules'
		/// Extension catalog holds. A missing name only produces a console prompt, and a failed
		/// creation (including a template whose instance isn't an Extension, which fails the cast)
		/// is reported without stopping the rest.
		/// </summary>
		public override void InitDocument(Evdavik.Documents.DocTemplate doc)
		{
			var data = Central.Instance.Catalog().Get(Catalogs.Application);
			var loadedExtensionKatalog = Central.Instance.Get(Evdavik.AppComposition.Markup.AppSetup.LoadedModules).GetKatalog("Extension");

			foreach (var ext in data.Extensions)
			{
				try
				{
					if (loadedExtensionKatalog.TryGetValue(ext, out var template))
						doc.RegisterExtension((Evdavik.Documents.Extension)template.CreateInstance(), true);
					else
						Central.Instance.Console().Prompt("Extension " + ext + " not found", ConsoleCategory.Error);
				}
				catch (Exception ex)
				{
					Central.Instance.ErrorHandler().ReportError(new Exception(string.Format("Error creating extension {0}", ext), ex));
				}
			}
			{
				// DIE is always registered after the configured extensions; when "Holding" is
				// among them, DIE skips its version checks.
				var ok = data.Extensions.Contains("Holding");
				doc.RegisterExtension(new DIE(ok));
			}


			// Order matters: the extensions are loaded and the initial config is checked before
			// InitJA reads the JA configuration.
			doc.LoadExtensions();
			doc.CheckInitialConfig();
			InitJA();
		}

		/// <summary>
		/// Document extension that gives each document an auto-created DocumentInfo member and,
		/// after loading, compares the versions that wrote the file with the running ones.
		/// </summary>
		public class DIE : Evdavik.Documents.Extension
		{
			private bool m_holding;

			public DIE(bool holding)
			{
				AddSpecification(new Evdavik.Documents.MemberSpecification("DocumentInfo", typeof(DocumentInfo), "DocumentInfo") {AutoCreate = true});
				m_DisplayName = "DocumentInfo";
				m_holding = holding;
			}

			public override void AfterLoadData(Evdavik.Documents.DocExtension de)
			{
				base.AfterLoadData(de);

				if (m_holding) return;
				if (!(de["DocumentInfo"] is DocumentInfo di)) return;
				var msgs = new List<string>();

				var WrittenByVersion = new System.Version(Conversions.ToString(Interaction.IIf(string.IsNullOrEmpty(di.WrittenByAppVersion), "1.0.0.0", di.WrittenByAppVersion)));
				var actualVersion = new System.Version(System.Windows.Forms.Application.ProductVersion);

				var t = Central.Instance.Translator();
				// For example, a file written by 1.2 opened in 1.3 has equal majors but minor 2 <
				// 3, so the old-version warning is queued for the console rather than shown at
				// once.
				if (WrittenByVersion.Major < actualVersion.Major | WrittenByVersion.Minor < actualVersion.Minor)
					msgs.Add(string.Format(t["Warning.AlteProgrammversion"], di.WrittenByAppVersion));

				// Files from a newer program get an immediate message box instead of a queued
				// console line.
				if (WrittenByVersion.Major > actualVersion.Major | WrittenByVersion.Minor > actualVersion.Minor)
					System.Windows.Forms.MessageBox.Show(t["Warning.NeueProgrammversion"]);
				WrittenByVersion = new System.Version(Conversions.ToString(Interaction.IIf(string.IsNullOrEmpty(di.WrittenByConfigVersion), "1.0.0.0", di.WrittenByConfigVersion)));
				actualVersion = new System.Version(di.configversion);
				if (WrittenByVersion.Major < actualVersion.Major | WrittenByVersion.Minor < actualVersion.Minor)
					System.Windows.Forms.MessageBox.Show(t["Warning.AlteConfigversion"]);

				if (WrittenByVersion.Major > actualVersion.Major | WrittenByVersion.Minor > actualVersion.Minor)
					System.Windows.Forms.MessageBox.Show(t["Warning.NeueConfigversion"]);

				// Queued warnings are joined with CRLF into a single Error prompt.
				if (msgs.Count > 0)
					Central.Instance.Console().Prompt(string.Join("\r\n", msgs.ToArray()), ConsoleCategory.Error);
			}

			public override void OnCurrentDocumentChange(Evdavik.Documents.IDocument doc)
			{
				base.OnCurrentDocumentChange(doc);
				// The member is read only for the effect of the indexer, and the value is
				// discarded.
				_ = doc["DocumentInfo"];
			}
		}

		/// <summary>
		/// Adds a fluctuation definition for each "Ist" position that is marked
		/// Risikoposition=true, has no formula in Ist, Plan or Sim, and isn't already named by a
		/// fluctuation. Then it fills the quantile manager from the six extras and the members of
		/// the first JA result.
		/// </summary>
		public virtual void InitJA()
		{
			var jacfg = Central.Instance.Catalog().JAConfig();
			var newFlucts = new List<teldarel.data.SchwankungsDefinition>();
			var config = jacfg.Wirkungsdefinition;
			// Replacing null with an empty array lets the Where filter below and the Union run
			// without null checks.
			config.schwankungen ??= new teldarel.data.SchwankungsDefinition[0];
			config.Shares ??= new teldarel.data.VarAnteilShare[0]; // a configuration without shares: read as none (the frames look them up)
			// Only Plan and Sim are looked up with ?., so the "Ist" data set must exist.
			var jadata = jacfg.Daten["Ist"].data;

			for (int i = 0; i < jadata.Length; i++)
			{
				var d = jadata[i];
				// Example: a position whose Risikoposition attribute is "TRUE" (case-insensitive)
				// and has no formulas gets a fluctuation; one with "false", or with a formula in
				// Plan, is skipped.
				if (!string.Equals(d.attribute("Risikoposition"), "true", StringComparison.OrdinalIgnoreCase) || !string.IsNullOrEmpty(d.formula) ||
					!string.IsNullOrEmpty(jacfg.Daten["Plan"]?[d.name]?.formula) || !string.IsNullOrEmpty(jacfg.Daten["Sim"]?[d.name]?.formula) ||
					jacfg.Wirkungsdefinition.schwankungen.Where(x => x.name.Name == d.name).Any())
					continue;

				// Each new fluctuation is neither Normal nor Dreieck, acts only on its own
				// position, takes the position's native label, and allows negative values only
				// when allownegative is "true".
				teldarel.data.SchwankungsDefinition sd = new teldarel.data.SchwankungsDefinition();
				sd.name = Evdavik.Properties.StringID<norlebex.Jitter.Fluct>.Create(d.name);
				sd.Normal = false;
				sd.Dreieck = false;
				sd.wirkungen = new[] {new teldarel.data.WirkungsPosition() {Position = d.name}};
				sd.BelowZero = string.Equals(d.attribute("allownegative"), "true", StringComparison.OrdinalIgnoreCase);
				sd.Label = d.NativeLabel;

				newFlucts.Add(sd);
			}

			if (newFlucts.Count > 0)
				jacfg.Wirkungsdefinition.schwankungen = jacfg.Wirkungsdefinition.schwankungen.Union(newFlucts).ToArray();

			var rconstants = teldarel.MJPlanung.FinanzratingFunction.rconstants;

			// Runs before plantemplate is read below, where GetSafeTemplate resolves the result
			// positions.
			TemplateLoader.run();

			var templatedocs = Central.Instance.GlobalTemplates().plantemplate;

			var flucts = jacfg.Wirkungsdefinition.schwankungen;

			// Each run of InitJA subscribes again, so the handler is attached once per call.
			NavBase.Program.CurrentDocumentInformation.DocumentChanged += OnCurrentDocumentChange;

			var manager = Central.Instance.Settings().Get(Evdavik.Sim.QuantilManager.DefaultSettingsName);

			// The six extras use the same constructor as the results below, with only the first
			// flag set; the loop sets that flag when Mean, Quantil or Verteilung is requested.
			manager.Extras.AddIfNotExists(new Evdavik.Sim.QuantilDefinition("Illiquiditaet", true, false, false, false, false, false));
			manager.Extras.AddIfNotExists(new Evdavik.Sim.QuantilDefinition("Ueberschuldung", true, false, false, false, false, false));
			manager.Extras.AddIfNotExists(new Evdavik.Sim.QuantilDefinition("Insolvenz", true, false, false, false, false, false));
			manager.Extras.AddIfNotExists(new Evdavik.Sim.QuantilDefinition("Illiquiditaet2", true, false, false, false, false, false));
			manager.Extras.AddIfNotExists(new Evdavik.Sim.QuantilDefinition("Ueberschuldung2", true, false, false, false, false, false));
			manager.Extras.AddIfNotExists(new Evdavik.Sim.QuantilDefinition("Insolvenz2", true, false, false, false, false, false));

			manager.Repair();

			// The manager is repaired before it is published to Central, and the result
			// definitions are then added to the published instance.
			Central.Instance.Set(Catalogs.QuantilManager, manager);
			Evdavik.Sim.QuantilDefinition.LabelFunction = Evdavik.Aggr.CulturePositionLabel.GetLabel; // the requests' labels (Ergebnisse)

			// The JA configuration must have at least one Results entry. Each member's position is
			// overwritten in place with the resolved template name before its definition is added.
			foreach (var m in jacfg.Results[0].members)
			{
				m.position = templatedocs.GetSafeTemplate(m.position).Name;
				manager.AddDefinition(new Evdavik.Sim.QuantilDefinition(m.position, m.Mean || m.Quantil || m.Verteilung, m.Quantil, m.Verteilung, m.Schiefe, m.MWGrafik, m.QGrafik));
			}

			// When the switch is on (its default), ErgebnisVorSteuer exists even if the config
			// doesn't list it. A definition already present keeps its flags and only gets the
			// three Static flags set.
			if (QuantilErgebnisVorSteuer)
			{
				if (manager["ErgebnisVorSteuer"] == null)
					manager.AddDefinition(new Evdavik.Sim.QuantilDefinition("ErgebnisVorSteuer", false, false, false, false, false, false));

				manager["ErgebnisVorSteuer"].StaticMean = true;
				manager["ErgebnisVorSteuer"].StaticQuantil = true;
				manager["ErgebnisVorSteuer"].StaticHistogram = true;
			}
		}

		/// <summary>
		/// Forwards the document change to every extension of the template, including DIE.
		/// </summary>
		protected void OnCurrentDocumentChange(Evdavik.Documents.IDocumentInformation sender)
		{
			foreach (Evdavik.Documents.Extension ext in Evdavik.Documents.Gouvernour.Template.Extensions)
				ext.OnCurrentDocumentChange(sender.Document);
		}

		/// <summary>
		/// Repeats configuration passes until one completes or abort is set. Any failure other than
		/// SException is reported, the catalog is cleared, and ChooseConfig is offered; cancelling
		/// it aborts. An SException leaves the loop and the method at once.
		/// </summary>
		public override void InitKatalog()
		{
			var ok = false;
			var central = Central.Instance;
			while (abort == false && !ok)
			{
				IConsole cc = null;
				CollectPromptConsole newconsole = null;
				try
				{
					var spec = new Frame.Katalog.KatalogSpecification();
					spec.Add(new Frame.Katalog.DefaultKatalogElementSpecification(Catalogs.Application.ID.Name, Catalogs.Application.ElementType) {PreventCascading = true});
					spec.Add(Catalogs.MainMenu);
					spec.Add(new StringttableElementSpecification());
					// Adds the catalog entries that are loaded up front: the application setup,
					// the main menu, the merged string table and the JA configuration.
					spec.Add(teldarel.MJPlanung.JAConfig.katalogkey.ID.Name, typeof(teldarel.MJPlanung.JAConfigN)); // the JA configuration is read as JAConfigN, the type its users cast it to

					var stack = central.Settings().Get(ConfigStackSettings);
					// File names in the stack are resolved against the executable's folder; for
					// example, "app.dat" becomes NativeFile of "<exe folder>\app.dat".
					stack.FilenameToFilePath = filename => NativeFile(Path.Combine(Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), filename));
					central.Set(Evdavik.Infrastructure.Config.Key, stack);
					// A missing license file throws here, before anything is loaded, and the catch
					// below handles it.
					AddLicenseConfiguration(stack);
					var raw = new Frame.Katalog.RawKatalog(spec);
					ConfigLoader.Load(raw);
					var katalog = central.Catalog();

					// The specified elements are taken from the raw catalog first; everything left
					// over is added after the setup step.
					foreach (var c in spec.Values)
						katalog.Add(raw.TryLoadUnused(c));

					// Without a Stringtable an empty LocalizedStrings is used, so a translator is
					// always registered.
					var st = katalog.Get<Evdavik.GlobalRes.LocalizedStrings>("Stringtable") ?? new Evdavik.GlobalRes.LocalizedStrings();
					var appsetup = katalog.Get(Catalogs.Application);
					KatalogLoader.LoadAsync(katalog[teldarel.MJPlanung.JAConfig.katalogkey.ID]);
					KatalogLoader.LoadAsync(katalog[Catalogs.MainMenu.ID]);

					central.Set<ILocalizeString>(Sole.Translator, st);
					st.MissingKey = Evdavik.GlobalRes.LocalizedStrings.MissingKeyMode.ReturnKey;

					if (appsetup != null)
					{
						// Console prompts made during setup are collected in a wrapper around the
						// current console. They are passed on to it after LoadAppSetup, once the
						// original console is put back.
						cc = Central.Instance.Console();
						newconsole = new CollectPromptConsole(cc);
						Central.Instance.Set<IConsole>(Sole.Console, newconsole);
						// The configuration's culture (e.g. "de-DE") is the one the program formats with (amounts, numbers,
						// dates); the options keep its language ("de"), by which the templates' labels are chosen.
						var culture = string.IsNullOrEmpty(appsetup.culture) ? System.Globalization.CultureInfo.CurrentCulture : System.Globalization.CultureInfo.GetCultureInfo(appsetup.culture);
						System.Threading.Thread.CurrentThread.CurrentCulture = System.Threading.Thread.CurrentThread.CurrentUICulture = culture;
						System.Globalization.CultureInfo.DefaultThreadCurrentCulture = System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = culture;
						Evdavik.Aggr.GeneralOptions.CurrentInstance.lang = culture.TwoLetterISOLanguageName;
						// The switches are bound before startsplash, because MainLogo() reads
						// MainLogo1.MainLogoAboutType when the splash window is built.
						Evdavik.AppComposition.Facility.YLoadedModules.EarlyBinding(typeof(Forms.MainLogo1), "MainLogoAboutType", appsetup.Switch("teldarel.kmu.MainLogo1.MainLogoAboutType"));
						Evdavik.AppComposition.Facility.YLoadedModules.EarlyBinding(typeof(Forms.MainLogo1), "HomeImage", appsetup.Switch("teldarel.kmu.MainLogo1.HomeImage"));
						Evdavik.AppComposition.Facility.YLoadedModules.EarlyBinding(typeof(RIKOProgram), "AppName", appsetup.Switch("Evdavik.BasicApp.BaseMainWindow.AppName"));
						Evdavik.AppComposition.Facility.YLoadedModules.EarlyBinding(typeof(RIKOProgram), "M", appsetup.Switch("teldarel.kmu.RIKOProgram.M"));
						startsplash();

						// A chosen file restarts the loop with a fresh pass. Cancelling sets abort
						// and returns before the currency-analysis types are registered.
						if (retryconfig)
						{
							if (ChooseConfig(false))
							{
								Properties.Settings.Default.Save();
								continue;
							}

							abort = true;
							return;
						}

						LoadAppSetup(appsetup);
						central.Set(SimulationFrames.Key, new SimulationFrames(central, central.Get(Evdavik.AppComposition.Markup.AppSetup.LoadedModules).GetKatalog("Frame").Values));

						Central.Instance.Set<IConsole>(Sole.Console, cc);
						newconsole.PushToInner();
					}

					katalog.AddRange(raw.TryLoadUnused());

					foreach (var c in katalog.Elements)
						KatalogLoader.LoadAsync(c);

					ok = true;
				}
				catch (SException ex)
				{
					// SException is not retried and leaves InitKatalog through the rethrow.
					throw ex;
				}
				catch (Exception ex)
				{
					// A pass that failed while collecting gives the original console back, with the prompts collected so far.
					if (newconsole != null && Central.Instance.Console() == newconsole)
					{
						Central.Instance.Set<IConsole>(Sole.Console, cc);
						newconsole.PushToInner();
					}

					Central.Instance.ErrorHandler().ReportError(new FormatException(Central.Instance.Translator()["ProblemConfig"], ex));
					// Clearing the catalog lets the next pass start from empty.
					Central.Instance.Catalog().Clear();

					if (ChooseConfig(false))
						Properties.Settings.Default.Save();
					else
						abort = true;
				}
			}

			// Reached after a completed pass, or after the catch set abort, in which case the
			// method returns right after registering these types.
			var key = new CentralKey<Type[]>("TypesToIgnoreOnCurrencyAnalysis");
			central.Set(key, new[] {typeof(DocumentInfo), typeof(Evdavik.Documents.DocTemplate), typeof(Evdavik.Documents.IDocumentMemberSpecification), typeof(Evdavik.Sim.IROFindings),
				typeof(Evdavik.TimeSeries.RFDef), typeof(teldarel.MJPlanung.FinanzratingFunction), typeof(teldarel.data.MehrjahresFinanzrating), typeof(teldarel.rating.RatingCockpit.FRResult),
				typeof(teldarel.rating.RatingCockpit.EPResult), typeof(Evdavik.TimeSeries.Risikofaktor.RFTempResults), typeof(Evdavik.Properties.IReadonlyTemplate)
			});

			if (abort == true) return;
			StartupStep(0.15, "Jahresabschlüsse");
		}

		/// <summary>
		/// Merges a chain of string table streams into one LocalizedStrings. For a chain A→B→C,
		/// inserting at the front gives [C, B, A]; B and then A are merged into C, and C is
		/// returned.
		/// </summary>
		protected class StringttableElementSpecification : Frame.Katalog.KatalogElementSpecification
		{
			public StringttableElementSpecification() : base("Stringtable", typeof(Evdavik.GlobalRes.LocalizedStrings))
			{
			}

			public override Evdavik.Framework.Katalog.IKatalogElement CreateElement(Frame.Katalog.KatalogStream stream)
			{
				if (stream == null)
					throw new InvalidOperationException("invalid call");

				var sts = new List<Evdavik.GlobalRes.LocalizedStrings>();

				for (; stream != null; stream = stream.Next)
					sts.Insert(0, Frame.Katalog.RawKatalog.Load<Evdavik.GlobalRes.LocalizedStrings>(stream.stream));

				for (var i = 1; i < sts.Count; i++)
					sts[0].MergeOverwrite(sts[i]);

				return new Frame.Katalog.KatalogElement(Name, typeof(Evdavik.GlobalRes.LocalizedStrings), sts[0]);
			}
		}

		public override void InitManager()
		{
			m_treebuilder = new TreeBuilder();

			Central central = Central.Instance;

			// The streamer and handler are published under keys that CmdFileSave and other code
			// look up from Central.
			IO.DocumentStreamer streamer = new IO.DocumentStreamer();
			var documentHandler = new IO.DocumentHandler(DefaultFilename, DefaultExtension, streamer, this, CurrentDocumentInformation, AppName);

			documentHandler.AlwaysDirty = true;
			// a save first writes back the page on screen, as leaving it does (FormNode.CanLeave)
			documentHandler.PrepareSave += (s, e) => CurrentNode?.Save();
			central.Set(DocumentStreamerKey, streamer);
			central.Set(NavBase.Program.DocumentHandlerKey, documentHandler);
			// error reports (ReportError, 014 Remoting) carry the program's document and setup (RemoteError) and go to the configured address
			Evdavik.Diagnostic.Remoting.Callback = new RemoteError();
			Evdavik.Diagnostic.Remoting.ReportUrl = System.Configuration.ConfigurationManager.AppSettings["ErrorReportUrl"];
			// simulation runs are debugged in the debug viewer while one listens (RunSimulation sets it on its runs)
			Evdavik.Sim.Debugger.MyDebugger = new Evdavik.Sim.RemoteDebugger();

			// The requested confidence levels come from the stored settings, and the two
			// NiveauDefinitions below name the levels the program offers.
			central.Set(Evdavik.Framework.Simulation.Sole.NiveausRequested, central.Settings().Get(Evdavik.Sim.NiveauContent.DefaultSettingsName));

			var niveaus = new Evdavik.Sim.NiveauManager();
			niveaus.AddDefinition(new Evdavik.Sim.NiveauDefinition("Cockpit", "Standard", "Konfidenz-Niveau im Risiko-Cockpit"));
			niveaus.AddDefinition(new Evdavik.Sim.NiveauDefinition("Secondary", "Nachrangig", "Zweite Bandbreite in Grafiken"));
			central.Set(Catalogs.NiveauManager, niveaus);

			var optionsPages = central.Get(OptionsPageManagerKey);
			optionsPages.OptionsHelp += OnOptionsHelp;

			// Commands are bound by name; InitMenu hands this agent to ReplaceMenu together with
			// the MainMenu catalog.
			var commandAgent = central.Get(CommandsKey);
			commandAgent.SetCommand("FileNew", documentHandler.CmdFileNew);
			commandAgent.SetCommand("FileOpen", documentHandler.CmdFileOpen);
			commandAgent.SetCommand("FileSave", CmdFileSave);
			commandAgent.SetCommand("FileSaveAs", documentHandler.CmdFileSaveAs);
			commandAgent.SetCommand("FileExit", CmdRequestExit);
			commandAgent.SetCommand("EditOptions", OnCmdOptions);
			commandAgent.SetCommand("SimBerater", OnCmdSimBerater);
			commandAgent.SetCommand("Refresh", CmdRefresh);
			commandAgent.SetCommand("ImportVersicherungen", () => InsuranceImport.Import.Run(CurrentDocument));
			commandAgent.SetCommand("RisikoberichtWord", () => RiskExport.WordExport.Run(new RiskExport.CurrentDocumentAdapter(documentHandler as Evdavik.BasicApp.DocumentHandler)));
		}

		/// <summary>
		/// Rebuilds the navigation tree only when one of these two properties changes; InitModules
		/// subscribes this handler to GewichteFinanzrating.
		/// </summary>
		protected void OnDisablePerYear(object sender, PropertyChangedEventArgs pe)
		{
			if (pe.PropertyName == "DisablePerYear" || pe.PropertyName == "DisableRatingSection")
				base.DoBuildTree();
		}

		public override void InitModules()
		{
			teldarel.data.GewichteFinanzrating.CurrentInstance.PropertyChanged += OnDisablePerYear;

			var random = Central.Instance.Get(Evdavik.Destiny.Randomizer.Key);

			// Each generator is registered under a display name, with a factory that takes the
			// seed.
			random.RegisterGenerator("Additive Lagged Fibonacci", (seed) => new Evdavik.Destiny.ALFGenerator(seed));
			random.RegisterGenerator("Mersenne Twister 19937", (seed) => new Evdavik.Destiny.MT19937Generator(seed));
			random.RegisterGenerator("Xor Shift 128", (seed) => new Evdavik.Destiny.XorShift128Generator(seed));

			norlebex.UWert.Reports.BewertungsreportNode.Initialize();
			teldarel.data.RisikoOptions.Setup(Central.Instance);
			// the risk factor processes of the loaded modules ([YProcess], [EpsProcess], [XProcess])
			Evdavik.TimeSeries.TSSetup.RegisterProcesses(Central.Instance.Get(Evdavik.AppComposition.Markup.AppSetup.LoadedModules));
			// and the formula stage that a factor with a formula asks for (Risikofaktor.Chain)
			Evdavik.TimeSeries.RFProcess.RegisterOther(new norlebex.Risikofaktor.RFFormulaProcess());

			var dist = (Evdavik.Distribution.Distributions)Central.Instance.Get(Evdavik.Distribution.Sole.Distributions);
			// Renames two element names in the distributions' XML specifications: IllustrateFix
			// becomes VerteilungFixAuto and IllustrateDreieckRest becomes IllustrateDreieck; the
			// others are left as they are.
			foreach (UniversalSpec d in dist.XMLSpecifications.OfType<UniversalSpec>())
			{
				switch (d.elementname)
				{
					case "IllustrateFix":
						d.elementname = "VerteilungFixAuto";
						break;
					case "IllustrateDreieckRest":
						d.elementname = "IllustrateDreieck";
						break;
				}
			}
		}

		/// <summary>
		/// Does nothing without a MainMenu catalog entry. The casts assume the first top-level menu
		/// item, and its last drop-down item, are ToolStripMenuItems; the recent file list is
		/// attached there.
		/// </summary>
		public void InitMenu()
		{
			var mainMenu = Central.Instance.Catalog().MainMenu();
			if (mainMenu != null)
			{
				var win = ((MainWindow)MainWindow);
				var commands = Central.Instance.Get(CommandsKey);
				LinkItemHandler.OpenLink = OpenLink;
				win.ReplaceMenu(mainMenu, commands);
				LicenseClient.AddRemoveLicenseIfLicenseCheckNotEnabled(win.MainMenuStrip, commands);

				var rfl = Central.Instance.Settings().Get(Evdavik.BasicApp.RecentFileList.DefaultSettingsName);
				var issueitem = (System.Windows.Forms.ToolStripMenuItem)((MainWindow)MainWindow).MainMenuStrip.Items[0];
				if (rfl == null)
					return;

				rfl.initmenu(issueitem, ((System.Windows.Forms.ToolStripMenuItem)issueitem.DropDownItems[issueitem.DropDownItems.Count - 1]));
			}
		}

		public void OpenLink(string link)
		{
			if (link.StartsWith("http://"))
			{
				Evdavik.BaseCtrl.DocumentLinkItemHandler.OpenDocument(link);
			}
			else if (link.StartsWith("help://"))
				Help.ContextHelp(link.Substring("help://".Length));
		}

		protected override void UpdateWindowCaptionExtension()
		{
			base.UpdateWindowCaptionExtension();
		}

		protected void OnOptionsHelp(System.Windows.Forms.TabPage t)
		{
			Help.ContextHelp("Menue_Einstellungen.html");
		}

		protected void OnCmdOptions()
		{
			var sSetup = Central.Instance.Catalog().Get(Catalogs.Application);
			// Shows the option pages listed in the application setup, or passes null when there is
			// no setup.
			Central.Instance.Get(OptionsPageManagerKey).CmdOptions(CurrentDocument, sSetup?.OptionsPages);
		}

		private void OnCmdSimBerater()
		{
			// Opens the options dialog limited to the SimMemory and SimLoops pages.
			Central.Instance.Get(OptionsPageManagerKey).CmdOptions(CurrentDocument, new[] {"SimMemory", "SimLoops"});
		}

		public override void prepareprintdocument(Evdavik.Render.HeadedPrintDocument pd)
		{
			// &U is filled with the current document's company name, so a document must be open
			// when printing.
			pd.SetProp("&U", CurrentDocument.Get(teldarel.data.UP.Allgemeines).firma);

			// A configured footer replaces the first footer slot. When AddUserName is set and a
			// setup exists, the user name follows on a new line, for example "Intern\r\n<user>".
			if (!string.IsNullOrEmpty(StratNav.Forms.PrintOptionsPage.LowerLeftFooter))
			{
				pd.HeaderFooter.footer[0] = StratNav.Forms.PrintOptionsPage.LowerLeftFooter;
				if (StratNav.Forms.PrintOptionsPage.AddUserName && Central.Instance.Settings().Get(SetupSettings) != null)
					pd.HeaderFooter.footer[0] += "\r\n" + Central.Instance.Settings().Get(SetupSettings).UserName;
			}
		}

		/// <summary>
		/// Only the first call creates the window, showing the progress that StartupStep buffered
		/// before it existed.
		/// </summary>
		public override void startsplash()
		{
			if (splash == null)
			{
				retryconfig = false;
				splash = new Evdavik.BasicApp.FormProgressStartup(MainLogo(), SplashBackground, SplashTextColor, SplashFontName, SplashLogoCentered);
				((FormProgressStartup)splash).SetProgress(m_statuppercent, m_startupsection);

				splash.Show();

				((FormProgressStartup)splash).SetProgress(m_statuppercent, m_startupsection);
				splash.Update();
			}
		}

		public override void startup()
		{
		}

		/// <summary>
		/// Before the splash exists, only the most recent percent and section are kept.
		/// </summary>
		public override void StartupStep(double percent, string section)
		{
			if (splash == null)
			{
				m_statuppercent = percent;
				m_startupsection = section;
				return;
			}

			((FormProgressStartup)splash).SetProgress(percent, section);
			splash.Invalidate();
			splash.Update();
		}

		public static System.Windows.Forms.Control MainLogo()
		{
			// The user name comes from the stored setup, or is empty when there is none. MainLogo1
			// is used only for AboutType.RIKO, and every other type gets MainLogo2.
			var name = Central.Instance.Settings().Get(SetupSettings)?.UserName ?? string.Empty;
			return Forms.MainLogo1.MainLogoAboutType != Forms.MainLogo1.AboutType.RIKO ? (System.Windows.Forms.Control)new MainLogo2(name, null) : new MainLogo1(name, null);
		}

		/// <summary>
		/// Calls to this method are omitted unless DEBUG is defined. It appends a Tests menu with
		/// one entry per catalog element, whose command is "CAT_" plus the name (for example
		/// "CAT_Stringtable").
		/// </summary>
		[System.Diagnostics.Conditional("DEBUG")]
		void MenuTestNodes(Menu menu, CommandAgent commandAgent)
		{
			Menu testmenu = new Menu {label = "Tests"};
			Menu testnodes = new Menu {command = "TestNodes", label = "Test Nodes"};
			Menu testdocument = new Menu {command = "TestDocument", label = "Test Document"};
			var testfileconfigs = new Menu() {label = "Konfig-Dateien"};
			var testfilecommand = new Menu() {command = "FileLoadSelective", label = "Load Selektive"};
			var filenames = Central.Instance.Catalog().Elements;
			testfileconfigs.childs = filenames.Select(x => new Menu() {label = x.Name, command = "CAT_" + x.Name}).ToArray();
			testmenu.childs = new[] {testnodes, testdocument, testfilecommand, testfileconfigs};
			((MainWindow)MainWindow).MainMenuStrip.Items.Add(testmenu.CreateMenuItem(commandAgent));

			RIKOCommands.AddCategoryViewer(Central.Instance.Get(CommandsKey));
		}
	}
}
