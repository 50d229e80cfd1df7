// File: StubMain.cs
// Purpose: Defines the primary entry point for the application,
//       performs startup initialization, service registration,
//       license checking, argument processing, and final window
//       creation with remote control support.

using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.AppComposition.Markup;
using Evdavik.BasicApp;
using Evdavik.Destiny;
using Evdavik.Diagnostic;
using Evdavik.GlobalRes;
using Evdavik.Intern;
using Evdavik.Render;
using Evdavik.Sim;
using HistNav;
using RemoteControl;
using StratNav.Frame.Config;
using StratNav.Frame.Katalog;
using NavBase;
using Evdavik.Services;

namespace StratNav
{
    /// <summary>
    /// Contains the Main entry point and important startup routines.
    /// </summary>
    public static class StubMain
    {
        /// <summary>
        /// Main entry point of the application:
        /// 1) Registers services with Central,
        /// 2) Checks license,
        /// 3) Processes command-line args,
        /// 4) Creates and shows the main window.
        /// </summary>
        /// <param name="args">Command-line arguments.</param>
        [STAThread]
        public static void Main(string[] args)
        {
            // 1) Windows UI initial setup
            Application.EnableVisualStyles();
            // Text rendering is set right after visual styles because WinForms accepts this
            // default only before any window is created; the rest of Main builds the window later,
            // so this call must stay at the top.
            Application.SetCompatibleTextRenderingDefault(true);

            // 2) Initialize central service container
            var central = Evdavik.Central.Instance;

            // 2a) Error handling
            central.SetInformation(
                new StandaloneServiceInformation<IErrorHandler>(Sole.ErrorHandler, () =>
                {
                    // use a log file if one is configured
                    var filename = Evdavik.configfile.filename(new SettingsKey<string>("errorlog"));
                    // The lambda reads the "errorlog" key when it is invoked. A null or empty file
                    // name selects the handler that only shows messages to the user; any other
                    // value is passed to the logging handler.
                    return (!string.IsNullOrEmpty(filename)
                        ? new LoggingErrorHandler(filename)
                        : (IErrorHandler)new UserMessageOnlyErrorHandler());
                }));

            // 2b) Console services
            central.SetInformation(
                new StandaloneServiceInformation<IConsole>(
                    Sole.Console, () => new WindowsConsole()));
            // Both console registrations use the same interface type and differ only in key, so
            // each lookup must pass the right key to get the intended console.
            central.SetInformation(
                new StandaloneServiceInformation<IConsole>(
                    Sole.LocaleConsole, () => new LocaleConsole()));

            // 2c) Catalog
            central.SetInformation(
                new StandaloneServiceInformation<IReadOnlyCatalog>(
                    Sole.Catalog, () => new Katalog()));

            // 2d) Translator
            central.SetInformation(
                new StandaloneServiceInformation<ILocalizeString>(
                    Sole.Translator, () => new DesignTimeStrings()));

            // 2e) Switch converter
            central.SetInformation(
                new StandaloneServiceInformation<ISwitchConverter>(
                    Switch.SwitchConverter, () => new SwitchConverter()));

            // 2f) Settings registry
            central.SetInformation(
                new StandaloneServiceInformation<ISettingsRegister>(
                    My.SettingsRegister, () => new My()));

            // 2g) Resource culture (the language of the property forms' and graph labels)
            central.SetInformation(
                new StandaloneServiceInformation<IResourceCulture>(
                    Sole.Resources, () => new Evdavik.GlobalRes.Resources()));

            // 3) Register all user-settings definitions and bind Default .NET settings.
            ISettingsRegister settingsRegister = central.Get<ISettingsRegister>(My.SettingsRegister);
            // Every definition is added before SetSettings binds the register to the .NET settings
            // object further down. Each one supplies a name, the user scope and the default value
            // that is used when no stored value exists.
            settingsRegister.AddDefinition(new UserSettingsDefinition<RecentFileList>(
                    RecentFileList.DefaultSettingsName.Name,
                    SettingsScope.User,
                    new RecentFileList()));
            settingsRegister.AddDefinition(new UserSettingsDefinition<ConfigStack>(
                    RIKOProgram.ConfigStackSettings.Name,
                    SettingsScope.User,
                    new ConfigStack()));
            // The selected license id starts as an empty string, so code that reads it must treat
            // empty as "nothing selected yet".
            settingsRegister.AddDefinition(new UserSettingsDefinition<string>(
                    RIKOProgram.SelectedLicenseIdSettings.Name,
                    SettingsScope.User,
                    string.Empty));
            // The favorites default is a new folder named "Favoriten"; the same setting is read
            // back below and given to the main window.
            settingsRegister.AddDefinition(new UserSettingsDefinition<FavoriteFolder>(
                    FavoriteFolder.DefaultSettingsName.Name,
                    SettingsScope.User,
                    new FavoriteFolder("Favoriten")));
            settingsRegister.AddDefinition(new UserSettingsDefinition<FileHandlingOptions>(
                    FileHandlingOptions.DefaultSettingsName.Name,
                    SettingsScope.User,
                    new FileHandlingOptions()));
            settingsRegister.AddDefinition(new UserSettingsDefinition<System.Drawing.Printing.PageSettings>(
                    Evdavik.Render.PrintManager.SettingsKey.Name,
                    SettingsScope.User,
                    new System.Drawing.Printing.PageSettings()));
            settingsRegister.AddDefinition(new UserSettingsDefinition<WindowOptions>(
                    WindowOptions.DefaultSettingsName.Name,
                    SettingsScope.User,
                    new WindowOptions()));
            settingsRegister.AddDefinition(new UserSettingsDefinition<TreeOptions>(
                    TreeOptions.DefaultSettingsName.Name,
                    SettingsScope.User,
                    new TreeOptions()));
            // Unlike the other definitions, the setup options default to null, so readers of this
            // setting must handle a missing value.
            settingsRegister.AddDefinition(new UserSettingsDefinition<Setupoptions>(
                    RIKOProgram.SetupSettings.Name,
                    SettingsScope.User,
                    null));
            settingsRegister.AddDefinition(new UserSettingsDefinition<Evdavik.Commands.UserTableSettings>(
                    Evdavik.Commands.UserTableSettings.DefaultSettingsName.Name,
                    SettingsScope.User,
                    new Evdavik.Commands.UserTableSettings()));
            settingsRegister.AddDefinition(new UserSettingsDefinition<QuantilManager>(
                    QuantilManager.DefaultSettingsName.Name,
                    SettingsScope.User,
                    new QuantilManager()));
            settingsRegister.AddDefinition(new UserSettingsDefinition<RNCSettings>(
                    RNCSettings.DefaultSettingsKey.Name,
                    SettingsScope.User,
                    new RNCSettings()));
            settingsRegister.AddDefinition(new UserSettingsDefinition<NiveauContent>(
                    NiveauContent.DefaultSettingsName.Name,
                    SettingsScope.User,
                    new NiveauContent()));
            // This setting is registered under the literal name "Proxy" rather than a
            // DefaultSettingsName member, so any code that looks it up must use that exact string.
            settingsRegister.AddDefinition(new UserSettingsDefinition<ProxySettings>(
                    "Proxy",
                    SettingsScope.User,
                    new ProxySettings()));
            settingsRegister.AddDefinition(new UserSettingsDefinition<Evdavik.Aggr.SimOptions>(
                    Evdavik.Aggr.SimOptions.DefaultSettingsName.Name,
                    SettingsScope.User,
                    new Evdavik.Aggr.SimOptions()));
            settingsRegister.AddDefinition(new UserSettingsDefinition<Evdavik.Aggr.GeneralOptions>(
                    Evdavik.Aggr.GeneralOptions.DefaultSettingsName.Name,
                    SettingsScope.User,
                    new Evdavik.Aggr.GeneralOptions()));
            settingsRegister.AddDefinition(new UserSettingsDefinition<Evdavik.Aggr.PrintOptions>(
                    Evdavik.Aggr.PrintOptions.DefaultSettingsName.Name,
                    SettingsScope.User,
                    new Evdavik.Aggr.PrintOptions()));
            settingsRegister.AddDefinition(new UserSettingsDefinition<teldarel.data.GewichteFinanzrating>(
                    teldarel.data.GewichteFinanzrating.DefaultSettingsName.Name,
                    SettingsScope.User,
                    new teldarel.data.GewichteFinanzrating()));
            settingsRegister.AddDefinition(new UserSettingsDefinition<norlebex.Risiken.Options.RiskExportSettings>(
                    norlebex.Risiken.Options.RiskExportSettings.DefaultSettingsName.Name,
                    SettingsScope.User,
                    new norlebex.Risiken.Options.RiskExportSettings()));
            // The register is bound to the application's default settings only after all
            // definitions are added, and the provider is named "LocalFileSettingsProvider".
            settingsRegister.SetSettings(central, StratNav.Properties.Settings.Default,
                    "LocalFileSettingsProvider");

            // 4) License check
            LicenseClient licenseClient = new LicenseClient(central);
            // The license check runs only after all services and settings are registered, so
            // anything it looks up through the container is already available.
            licenseClient.InitLicenseCheck();
            // An invalid license ends Main without creating a window or loading any further
            // assemblies.
            if (!licenseClient.IsValid)
                return;

            // These assemblies are loaded by name after the licence check and before RIKOProgram
            // is built.
            // norlebex.uprofil.data and norlebex.gesamtrating are built into norlebex.Risiken.
            AppDomain.CurrentDomain.Load("norlebex.Risiken");

            // 5) Create the RIKOProgram for configuration & splash screens
            RIKOProgram RIKP = new RIKOProgram();

            // Check for special arguments
            if (args.Any())
            {
                // -c for config override
                var cfgOpt = args.FirstOrDefault(x => x.StartsWith("-c"));
                // Only the first argument that starts with "-c" counts. The text after the
                // two-letter prefix becomes the override, so "-cmy.cfg" yields "my.cfg", and a
                // bare "-c" yields an empty string.
                if (cfgOpt != null)
                {
                    RIKP.ConfigLoader.ConfigOverride = cfgOpt.Substring(2);
                    // Except yields distinct elements. It removes every copy of the option and
                    // also collapses duplicates among the remaining arguments to a single entry.
                    args = args.Except(new[] { cfgOpt }).ToArray();
                }

                // -r is removed from the arguments
                var remoteOpt = args.FirstOrDefault(x => x.StartsWith("-r"));
                // Any argument starting with "-r" matches, including longer ones such as "-run".
                if (remoteOpt != null)
                {
                    // The option is only removed here, so MainWindow never receives it among its
                    // arguments.
                    args = args.Except(new[] { remoteOpt }).ToArray();
                }

                // -s for random seed
                var seedOpt = args.FirstOrDefault(x => x.StartsWith("-s"));
                // The seed is applied before RIKP.Init runs, so anything created during
                // initialization sees the new seed.
                if (seedOpt != null)
                {
                    // The option is removed before its value is used. Substring(2) drops the "-s"
                    // prefix, so "-s42" yields "42".
                    args = args.Except(new[] { seedOpt }).ToArray();
                    // apply the randomizer seed
                    Evdavik.Central.Instance.Get<Randomizer>(Evdavik.Destiny.Randomizer.Key).Seed = seedOpt.Substring(2);
                }
            }

            // 6) Perform RIKOProgram init
            RIKP.Init();
            // Init can request an abort, and Main then stops before any window is built. The same
            // flag is checked again just before Run.
            if (RIKP.abort) return;

            // The startup steps are reported with 0.8 here and 0.9 later, so the values passed
            // rise in the order the steps happen.
            RIKP.StartupStep(0.8, "Main Window");

            // Create window
            MainWindow mainWindow = new MainWindow(args);

            // Provide navigation systems
            mainWindow.Commands = central.Get<Evdavik.Commands.CommandAgent>(NavBase.Program.CommandsKey);
            // Commands and navigator come from the container under keys defined on
            // NavBase.Program. They must be set before the favorites step, which uses the node
            // resolver assigned next.
            mainWindow.Navigator = central.Get<Evdavik.Commands.FavHistNav.NavigationGovernor>(NavBase.Program.NavigatorKey);
            // The resolver is tied to the window's tree view and the current document. The
            // favorites validation below depends on it, so it has to be assigned first.
            mainWindow.NodeResolver = new Evdavik.Nodes.NodeResolver(
                mainWindow.TreeView1, NavBase.Program.CurrentDocument);

            // Favorites
            FavoriteFolder favorites = Evdavik.Services._CentralServices.Settings(Central.Instance)
                .Get<FavoriteFolder>(HistNav.FavoriteFolder.DefaultSettingsName);
            ((FavoriteItem)favorites).Validate(mainWindow.NodeResolver);
            // The favorites are validated against the resolver before they are handed to the
            // window.
            mainWindow.Favourites = favorites;

            // Let RIKOProgram handle the main window load
            mainWindow.Load += new EventHandler(RIKP.OnMainWindowLoad);
            // The Load handler is attached above, before Run receives the window at the end of
            // Main, so RIKOProgram's handler is in place when the window loads.
            RIKP.StartupStep(0.9, "Program Startup");

            // Initialize the menu structure
            RIKP.InitMenu();

            // Register remote control listener
            try
            {
                // The callback fetches the document handler from the container each time a remote
                // request arrives, then opens the given file with the flag true and no further
                // argument.
                RemoteListener.Setup(mainWindow, (filename) =>
                {
                    // callback for file opening
                    central.Get<DocumentHandler>(NavBase.Program.DocumentHandlerKey)
                           .DoFileOpen(filename, true, null);
                });
            }
            catch (Exception ex)
            {
                // A failure during listener setup is reported through the error handler registered
                // at the start, which either logs to the configured file or shows a message.
                Evdavik.Services._CentralServices.ErrorHandler(central).ReportError(ex);
                // Startup stops here, so the window is never run when the remote listener could
                // not be set up.
                return;
            }

            // Hand control to RIKOProgram for the final run
            if (!RIKP.abort)
                RIKP.Run(mainWindow);
        }
    }
}
