/*
 * Checks the application's license against a license server and keeps the outcome in two places:
 * the per-user Properties.Settings and the central settings service. InitLicenseCheck turns
 * version-tracked flags into deletion and update requests and configures a WebClient. It hands
 * that client, the public key and a roaming isolated store to the licensing host, then validates
 * the license and records its id and owner. SelectIsolatedStorage moves license files from an
 * older store into the roaming store first. ChangeLicense, bound to the ChangeL command by
 * AddLicenseCheckIfEnabled, lets the user switch licenses.
 */
using SolroTo.Licensing.Client.Contracts.View;
using SolroTo.Licensing.Client.License;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.ApplicationServices;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BasicApp;
using Evdavik.Commands;
using Evdavik.Services;
using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.IO.IsolatedStorage;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Windows.Forms;

namespace StratNav
{
    public class LicenseClient
    {
        bool isDebug;
        readonly ICentralServiceProvider central;

        public LicenseClient(ICentralServiceProvider central) => this.central = central;

        [Conditional("DEBUG")]
        void SetIsDebug() => isDebug = true;

        bool licenseValid = true;
        public bool IsValid { get { return licenseValid; } }

        /// <summary>
        /// Calls are only compiled in where the EnableLicenseCheck symbol is defined; otherwise
        /// IsValid keeps its initial true.
        /// </summary>
        [Conditional("EnableLicenseCheck")]
        public void InitLicenseCheck()
        {
            string appver = SettingsWrapper.ApplicationVersion.Version.ToString();
            var settings = StratNav.Properties.Settings.Default;

            using (var wc = new WebClient())
            {
                // Each flag is raised once per application version: only when the app asks for it
                // and the version stored for it differs from the running one, and that version is
                // recorded once the step is done.
                if (settings.AppForceLicenseDeletion && !SettingsWrapper.IsCurrentVersion("ForcedLicenseDeletionLastVersion"))
                    settings.ForceLicenseDeletion = true;
                if (settings.AppRequiresLicenseUpdate && !SettingsWrapper.IsCurrentVersion("RequiredLicenseUpdateLastVersion"))
                    settings.RequiresLicenseUpdate = true;

                // The system default proxy is given the current user's default credentials, so a
                // proxy that asks for authentication receives them.
                IWebProxy autoDetectedProxySettings = WebRequest.DefaultWebProxy;
                if (autoDetectedProxySettings != null)
                {
                    autoDetectedProxySettings.Credentials = CredentialCache.DefaultCredentials;
                    wc.Proxy = autoDetectedProxySettings;
                }

                bool RequiresLicenseUpdate = settings.RequiresLicenseUpdate;
                bool ForceLicenseDeletion = settings.ForceLicenseDeletion;

                wc.Encoding = System.Text.Encoding.UTF8;
                // isDebug selects the Debug.LicenseServerUrl entry of the app config; otherwise
                // Release.LicenseServerUrl is used.
                wc.BaseAddress = ConfigurationManager.AppSettings[isDebug ? "Debug.LicenseServerUrl" : "Release.LicenseServerUrl"];

                Host.Integrate(wc, Constants.PublicLicenseApiKey, SelectIsolatedStorage(), "");

                LicenseManager.Initialize(ForceLicenseDeletion);

                // The deletion request is cleared and its version recorded right after Initialize,
                // whatever Validate returns, so a forced deletion is not repeated on the next
                // start.
                settings.ForceLicenseDeletion = false;
                settings.ForcedLicenseDeletionLastVersion = appver;
                settings.Save();

                // Validate starts from the license id saved by an earlier run or by ChangeLicense,
                // and returns the id of the validated instance through licenseInstanceId.
                var activationResult = LicenseManager.Validate(_CentralServices.Settings(central).Get<string>(RIKOProgram.SelectedLicenseIdSettings), RequiresLicenseUpdate, out var licenseInstanceId);

                // On failure the update request stays set, so the next start asks for the update
                // again.
                if (activationResult.ActivationStatus != SolroTo.Licensing.Client.Contracts.ActivationStatus.Successful)
                { 
                    licenseValid = false; 
                    return;
                }

                _CentralServices.Settings(central).Set<string>(RIKOProgram.SelectedLicenseIdSettings, licenseInstanceId);

                // Company and user name from the license become the setup options that
                // RemoteError.SetupMessage later reads for error reports.
                var setup = new Setupoptions
                {
                    CompanyName = activationResult.LicenseInformation.CompanyName,
                    UserName = activationResult.LicenseInformation.Name
                };

                _CentralServices.Settings(central).Set<Setupoptions>(RIKOProgram.SetupSettings, setup);

                settings.RequiresLicenseUpdate = false;
                settings.RequiredLicenseUpdateLastVersion = appver;
                settings.Save();

                licenseValid = true;
            }
        }

        /// <summary>
        /// Returns the user-and-assembly roaming store after moving license files out of the
        /// non-roaming user store for the assembly; once the old directory is deleted, later calls
        /// find nothing to move.
        /// </summary>
        static IsolatedStorageFile SelectIsolatedStorage()
        {
            var licenseStoragePath = SolroTo.Licensing.Client.License.Constants.LicenseStoragePath;
            if (!licenseStoragePath.EndsWith("\\")) licenseStoragePath += "\\";

            var currentIsolatedStorage = IsolatedStorageFile.GetStore(IsolatedStorageScope.User | IsolatedStorageScope.Assembly | IsolatedStorageScope.Roaming, null, null);
            var currentHasUserDirectory = currentIsolatedStorage.DirectoryExists(licenseStoragePath);

            var oldIsolatedStorage = IsolatedStorageFile.GetUserStoreForAssembly();
            if (oldIsolatedStorage.DirectoryExists(licenseStoragePath))
            {
                // GetFileNames returns bare names, so the directory prefix is added back before
                // the transfer; the target directory is only created when there is a file to move.
                var filepaths = oldIsolatedStorage.GetFileNames(licenseStoragePath + "*");
                if (filepaths.Length > 0 & !currentHasUserDirectory)
                    currentIsolatedStorage.CreateDirectory(licenseStoragePath);

                TransferFiles(oldIsolatedStorage, currentIsolatedStorage, filepaths.Select(x => licenseStoragePath + x).ToArray());
                oldIsolatedStorage.DeleteDirectory(licenseStoragePath);
            }

            return currentIsolatedStorage;
        }

        /// <summary>
        /// A file already present in the destination wins and is not overwritten, since CopyFile's
        /// CreateNew would throw on it; the source file is deleted either way.
        /// </summary>
        static void TransferFile(IsolatedStorageFile srcStorage, IsolatedStorageFile destStorage, string filePath)
        {
            if (!destStorage.FileExists(filePath)) CopyFile(srcStorage, destStorage, filePath);
            srcStorage.DeleteFile(filePath);
        }
        static void TransferFiles(IsolatedStorageFile srcStorage, IsolatedStorageFile destStorage, string[] filePaths)
        {
            foreach (var filePath in filePaths) TransferFile(srcStorage, destStorage, filePath);
        }
        static void CopyFile(IsolatedStorageFile srcStorage, IsolatedStorageFile destStorage, string filePath)
        {
            using (var srcStream = srcStorage.OpenFile(filePath, FileMode.Open))
            using (var destStream = destStorage.OpenFile(filePath, FileMode.CreateNew))
            {
                srcStream.CopyTo(destStream);
            }
        }

        public static void AddRemoveLicenseIfLicenseCheckNotEnabled(MenuStrip menu, CommandAgent commandAgent)
        {
        }
        private static void RemoveLicense(object sender, EventArgs e)
        {
            var fileName = Directory.EnumerateFiles(Application.LocalUserAppDataPath + @"\..\")
                .FirstOrDefault(file => file.EndsWith(".dat"));
            if (fileName != null)
                File.Delete(fileName);

            Central.Instance.LocaleConsole().Prompt("MsgBox.RestartToActivate", ConsoleCategory.Debug);
        }

        /// <summary>
        /// Registers ChangeLicense as the ChangeL command; as with InitLicenseCheck, calls only
        /// compile in with EnableLicenseCheck.
        /// </summary>
        [Conditional("EnableLicenseCheck")]
        public static void AddLicenseCheckIfEnabled(CommandAgent commands) =>
            commands.SetCommand("ChangeL", ChangeLicense);

        /// <summary>
        /// Only a successful selection of a different license changes anything: the new owner goes
        /// into the setup options, the id is stored for the next InitLicenseCheck, and the user is
        /// asked to restart.
        /// </summary>
        static void ChangeLicense()
        {
            var settings = _CentralServices.Settings(Central.Instance);
            var selectedLicenseID = settings.Get<string>(RIKOProgram.SelectedLicenseIdSettings);
            if (LicenseManager.ShowLicenseInformationSelection(selectedLicenseID, out LicenseInformationViewModel selectedLicense, false) == SolroTo.Licensing.Client.Contracts.ActivationStatus.Successful
                && selectedLicenseID != selectedLicense.Id)
            {
                var setup = new Setupoptions
                {
                    CompanyName = selectedLicense.CompanyName,
                    UserName = selectedLicense.Name
                };

                settings.Set<Setupoptions>(RIKOProgram.SetupSettings, setup);

                // Recording the current version as the last required update keeps InitLicenseCheck
                // from raising a new update request for this version on the next start.
                StratNav.Properties.Settings.Default.RequiredLicenseUpdateLastVersion = SettingsWrapper.ApplicationVersion.Version.ToString();
                settings.Set<string>(RIKOProgram.SelectedLicenseIdSettings, selectedLicense.Id);
                StratNav.Properties.Settings.Default.Save();
                var translator = _CentralServices.Translator(Central.Instance);

                _CentralServices.Console(Central.Instance).Prompt(translator["MsgBox.RestartToActivate"], ConsoleCategory.Debug);
            }
        }
    }
}
