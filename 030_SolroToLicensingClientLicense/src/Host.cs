/*
 * Wires the licensing client together and checks server reachability when no license is loaded.
 * Integrate builds the license service on the given web client, along with the signature verifier
 * and the isolated-storage adapter, and sets up AutoMapper. It then has each feature publish its
 * delegate into FlowEntryPoints. LicenseManager works only through those delegates, so Integrate
 * must run before LicenseManager.Initialize, which calls CheckNoLicenseAndOffline.
 */
using System;
using System.IO.IsolatedStorage;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Windows.Forms;
using AutoMapper;
using SolroTo.Licensing.Client.Contracts;
using SolroTo.Licensing.Client.Contracts.View;
using SolroTo.Licensing.Client.Data.Adapters;
using SolroTo.Licensing.Client.Data.Services;
using SolroTo.Licensing.Client.License.Features;

namespace SolroTo.Licensing.Client.License
{
    public static class Host
    {
        /// <summary>
        /// Set by Integrate. CheckNoLicenseAndOffline reads its BaseAddress and Credentials, so
        /// Integrate must have run before that check.
        /// </summary>
        private static WebClient _client;

        public static void Integrate(WebClient client, string publicApiKey, IsolatedStorageFile isolatedStorage, string pathToDatFile)
        {
            _client = client;
            var licenseService = new LicenseService(client);
            var licenseEncryption = new LicenseEncryption(publicApiKey);
            var licenseFileSystem = new LicenseFileSystemAdapter(isolatedStorage, Constants.LicenseStoragePath);
            // The application version handed to the version-aware features below. A host without
            // an entry assembly (a test runner's AppDomain) gives the assembly calling Integrate.
            var version = (Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly()).GetName().Version;

            Mapper.Initialize(TypeMappingsViewModel.AddMappings);

            // Each Create().Integrate() stores the feature's method in a FlowEntryPoints property,
            // and calls made before this point find that property null.
            GetClientId.Create().Integrate();
            ActivateLicense.Create(licenseService).Integrate();
            DeactivateLicense.Create(licenseService).Integrate();
            SaveLicense.Create(licenseEncryption, licenseFileSystem).Integrate();
            ConvertToLicenseInformationViewModel.Create(licenseEncryption, version).Integrate();
            DeserializeLicenseInformation.Create().Integrate();
            ConvertToLicenseInformationViewModels.Create().Integrate();
            DeserializeActivatedLicense.Create(licenseFileSystem).Integrate();
            SaveDatFileToDisk.Create(pathToDatFile).Integrate();
            RemoveDatFileFromDisk.Create(pathToDatFile).Integrate();
            GetAllActivatedLicenses.Create(licenseFileSystem).Integrate();
            UpdateVersionInformations.Create(licenseService, version).Integrate();
            RemoveLicenseFromDisk.Create(licenseFileSystem).Integrate();
            SetLicenseInformationListView.Create().Integrate();
            RemoveAllLicenseFiles.Create(licenseFileSystem).Integrate();
        }

        public static void CheckNoLicenseAndOffline()
        {
            // With at least one license loaded, the method returns without any network call.
            if (!LicenseManager.AllLicenseInformations.Any())
            {
                try
                {
                    // This is plain string concatenation, so BaseAddress must end with a slash for
                    // the path to become .../api/Status.
                    var request = (HttpWebRequest)WebRequest.Create(_client.BaseAddress + "api/Status");
                    // A HEAD request with a 4000 ms timeout and no redirects keeps the probe
                    // short; only whether GetResponse throws matters.
                    request.Timeout = 4000;
                    request.AllowAutoRedirect = false;
                    request.Method = "HEAD";

                    using (request.GetResponse())
                    {
                    }
                }
                catch (Exception)
                {
                    // Any failure, such as a timeout or an error status raised as WebException,
                    // shows this message, which reports whether credentials are set, and then ends
                    // the process with exit code 0.
                    MessageBox.Show(
                        $"Es konnte keine Internetverbindung hergestellt werden. Sie können deshalb auch keine Lizenz aktivieren. Sie können hier nachschauen, ob eine Verbindung mit dem Server hergestellt werden kann: Proxy benutzt: {_client.Credentials != null}.",
                        "Lizenzserver", MessageBoxButtons.OK);
                    Application.Exit();
                    Environment.Exit(0);
                }
            }
        }
    }
}
